Partial Class Internet
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Friend WithEvents MainMenu1 As System.Windows.Forms.MainMenu
    Friend WithEvents MenuItem1 As System.Windows.Forms.MenuItem
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents ComboBox1 As System.Windows.Forms.ComboBox
    Friend WithEvents CheckBox1 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox2 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox3 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox4 As System.Windows.Forms.CheckBox
    Friend WithEvents MenuItem2 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem3 As System.Windows.Forms.MenuItem
    Friend WithEvents CheckBox5 As System.Windows.Forms.CheckBox

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer. 
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(Internet))
        Me.MainMenu1 = New System.Windows.Forms.MainMenu()
        Me.MenuItem1 = New System.Windows.Forms.MenuItem()
        Me.MenuItem2 = New System.Windows.Forms.MenuItem()
        Me.MenuItem3 = New System.Windows.Forms.MenuItem()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.ComboBox1 = New System.Windows.Forms.ComboBox()
        Me.CheckBox1 = New System.Windows.Forms.CheckBox()
        Me.CheckBox2 = New System.Windows.Forms.CheckBox()
        Me.CheckBox3 = New System.Windows.Forms.CheckBox()
        Me.CheckBox4 = New System.Windows.Forms.CheckBox()
        Me.CheckBox5 = New System.Windows.Forms.CheckBox()
        Me.MainMenu1.MenuItems.Add(Me.MenuItem1)
        Me.MainMenu1.MenuItems.Add(Me.MenuItem2)
        Me.MenuItem1.Text = "Done"
        Me.MenuItem2.MenuItems.Add(Me.MenuItem3)
        Me.MenuItem2.Text = "Menu"
        Me.MenuItem3.Text = "Help"
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Size = New System.Drawing.Size(176, 14)
        Me.ComboBox1.Location = New System.Drawing.Point(24, 48)
        Me.ComboBox1.Size = New System.Drawing.Size(120, 26)
        Me.CheckBox1.Font = New System.Drawing.Font("Nina", 9.0!, System.Drawing.FontStyle.Regular)
        Me.CheckBox1.Location = New System.Drawing.Point(8, 32)
        Me.CheckBox1.Size = New System.Drawing.Size(144, 16)
        Me.CheckBox1.Text = "Move IE Temps to:"
        Me.CheckBox2.Font = New System.Drawing.Font("Nina", 8.25!, System.Drawing.FontStyle.Regular)
        Me.CheckBox2.Location = New System.Drawing.Point(8, 88)
        Me.CheckBox2.Size = New System.Drawing.Size(176, 16)
        Me.CheckBox2.Text = "Enables Caching of SSL Pages"
        Me.CheckBox3.Font = New System.Drawing.Font("Nina", 8.25!, System.Drawing.FontStyle.Regular)
        Me.CheckBox3.Location = New System.Drawing.Point(8, 104)
        Me.CheckBox3.Size = New System.Drawing.Size(168, 16)
        Me.CheckBox3.Text = "Increase Internet throughput"
        Me.CheckBox4.Font = New System.Drawing.Font("Nina", 8.25!, System.Drawing.FontStyle.Regular)
        Me.CheckBox4.Location = New System.Drawing.Point(8, 120)
        Me.CheckBox4.Size = New System.Drawing.Size(168, 16)
        Me.CheckBox4.Text = "Force Off SSL (Speed Up POP)"
        Me.CheckBox5.Font = New System.Drawing.Font("Nina", 8.25!, System.Drawing.FontStyle.Regular)
        Me.CheckBox5.Location = New System.Drawing.Point(8, 136)
        Me.CheckBox5.Size = New System.Drawing.Size(152, 16)
        Me.CheckBox5.Text = "Move Inbox to Storage Card"
        Me.Controls.Add(Me.CheckBox1)
        Me.Controls.Add(Me.ComboBox1)
        Me.Controls.Add(Me.CheckBox2)
        Me.Controls.Add(Me.CheckBox3)
        Me.Controls.Add(Me.CheckBox4)
        Me.Controls.Add(Me.CheckBox5)
        Me.Controls.Add(Me.PictureBox1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Menu = Me.MainMenu1
        Me.MinimizeBox = False
        Me.Text = "Internet"

    End Sub

End Class
