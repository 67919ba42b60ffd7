Partial Class fSystem
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    'Form invalida a Dispose para limpiar la lista de componentes.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(fSystem))
        Me.MainMenu1 = New System.Windows.Forms.MainMenu()
        Me.MenuItem1 = New System.Windows.Forms.MenuItem()
        Me.MenuItem2 = New System.Windows.Forms.MenuItem()
        Me.MenuItem4 = New System.Windows.Forms.MenuItem()
        Me.MenuItem5 = New System.Windows.Forms.MenuItem()
        Me.MenuItem7 = New System.Windows.Forms.MenuItem()
        Me.MenuItem6 = New System.Windows.Forms.MenuItem()
        Me.MenuItem3 = New System.Windows.Forms.MenuItem()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.CheckBox1 = New System.Windows.Forms.CheckBox()
        Me.CheckBox2 = New System.Windows.Forms.CheckBox()
        Me.CheckBox3 = New System.Windows.Forms.CheckBox()
        Me.CheckBox4 = New System.Windows.Forms.CheckBox()
        Me.CheckBox5 = New System.Windows.Forms.CheckBox()
        Me.CheckBox6 = New System.Windows.Forms.CheckBox()
        Me.CheckBox7 = New System.Windows.Forms.CheckBox()
        Me.CheckBox8 = New System.Windows.Forms.CheckBox()
        '
        'MainMenu1
        '
        Me.MainMenu1.MenuItems.Add(Me.MenuItem1)
        Me.MainMenu1.MenuItems.Add(Me.MenuItem2)
        '
        'MenuItem1
        '
        Me.MenuItem1.Text = "Done"
        '
        'MenuItem2
        '
        Me.MenuItem2.MenuItems.Add(Me.MenuItem4)
        Me.MenuItem2.MenuItems.Add(Me.MenuItem5)
        Me.MenuItem2.MenuItems.Add(Me.MenuItem7)
        Me.MenuItem2.MenuItems.Add(Me.MenuItem6)
        Me.MenuItem2.MenuItems.Add(Me.MenuItem3)
        Me.MenuItem2.Text = "Menu"
        '
        'MenuItem4
        '
        Me.MenuItem4.Text = "Adjust Clock"
        '
        'MenuItem5
        '
        Me.MenuItem5.Text = "Start Menu"
        '
        'MenuItem7
        '
        Me.MenuItem7.Text = "HOME ShortCuts"
        '
        'MenuItem6
        '
        Me.MenuItem6.Text = "-"
        '
        'MenuItem3
        '
        Me.MenuItem3.Text = "Help"
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Size = New System.Drawing.Size(176, 14)
        '
        'CheckBox1
        '
        Me.CheckBox1.Font = New System.Drawing.Font("Nina", 8.25!, System.Drawing.FontStyle.Regular)
        Me.CheckBox1.Location = New System.Drawing.Point(16, 24)
        Me.CheckBox1.Size = New System.Drawing.Size(144, 16)
        Me.CheckBox1.Text = "Activates ClearType"
        '
        'CheckBox2
        '
        Me.CheckBox2.Font = New System.Drawing.Font("Nina", 8.25!, System.Drawing.FontStyle.Regular)
        Me.CheckBox2.Location = New System.Drawing.Point(16, 40)
        Me.CheckBox2.Size = New System.Drawing.Size(136, 16)
        Me.CheckBox2.Text = "Disables CallDrop Sound"
        '
        'CheckBox3
        '
        Me.CheckBox3.Font = New System.Drawing.Font("Nina", 8.25!, System.Drawing.FontStyle.Regular)
        Me.CheckBox3.Location = New System.Drawing.Point(16, 56)
        Me.CheckBox3.Size = New System.Drawing.Size(152, 16)
        Me.CheckBox3.Text = "Animated Menu"
        '
        'CheckBox4
        '
        Me.CheckBox4.Font = New System.Drawing.Font("Nina", 8.25!, System.Drawing.FontStyle.Regular)
        Me.CheckBox4.Location = New System.Drawing.Point(16, 72)
        Me.CheckBox4.Size = New System.Drawing.Size(144, 16)
        Me.CheckBox4.Text = "Speed Up Display"
        '
        'CheckBox5
        '
        Me.CheckBox5.Font = New System.Drawing.Font("Nina", 8.25!, System.Drawing.FontStyle.Regular)
        Me.CheckBox5.Location = New System.Drawing.Point(16, 88)
        Me.CheckBox5.Size = New System.Drawing.Size(152, 16)
        Me.CheckBox5.Text = "Disables 3s delay in Ringtone"
        '
        'CheckBox6
        '
        Me.CheckBox6.Font = New System.Drawing.Font("Nina", 8.25!, System.Drawing.FontStyle.Regular)
        Me.CheckBox6.Location = New System.Drawing.Point(16, 104)
        Me.CheckBox6.Size = New System.Drawing.Size(144, 16)
        Me.CheckBox6.Text = "More Loops in Alarm"
        '
        'CheckBox7
        '
        Me.CheckBox7.Font = New System.Drawing.Font("Nina", 8.25!, System.Drawing.FontStyle.Regular)
        Me.CheckBox7.Location = New System.Drawing.Point(16, 120)
        Me.CheckBox7.Size = New System.Drawing.Size(136, 16)
        Me.CheckBox7.Text = "Vibrating Menus"
        '
        'CheckBox8
        '
        Me.CheckBox8.Font = New System.Drawing.Font("Nina", 8.25!, System.Drawing.FontStyle.Regular)
        Me.CheckBox8.Location = New System.Drawing.Point(16, 136)
        Me.CheckBox8.Size = New System.Drawing.Size(136, 16)
        Me.CheckBox8.Text = "Fast ShutDown"
        '
        'fSystem
        '
        Me.Controls.Add(Me.CheckBox1)
        Me.Controls.Add(Me.CheckBox2)
        Me.Controls.Add(Me.CheckBox3)
        Me.Controls.Add(Me.CheckBox4)
        Me.Controls.Add(Me.CheckBox5)
        Me.Controls.Add(Me.CheckBox6)
        Me.Controls.Add(Me.CheckBox7)
        Me.Controls.Add(Me.CheckBox8)
        Me.Controls.Add(Me.PictureBox1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Menu = Me.MainMenu1
        Me.MinimizeBox = False
        Me.Text = "fSystem"

    End Sub

#End Region

    Friend WithEvents MainMenu1 As System.Windows.Forms.MainMenu
    Friend WithEvents MenuItem1 As System.Windows.Forms.MenuItem
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents CheckBox1 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox2 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox3 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox4 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox5 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox6 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox7 As System.Windows.Forms.CheckBox
    Friend WithEvents MenuItem2 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem3 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem4 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem5 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem6 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem7 As System.Windows.Forms.MenuItem
    Friend WithEvents CheckBox8 As System.Windows.Forms.CheckBox
End Class
