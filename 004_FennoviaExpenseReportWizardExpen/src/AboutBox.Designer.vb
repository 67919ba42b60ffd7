Partial Class AboutBox
	Inherits System.Windows.Forms.Form

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
	End Sub

	Friend WithEvents Label3 As System.Windows.Forms.Label
	Friend WithEvents Label5 As System.Windows.Forms.Label
	Friend WithEvents Label4 As System.Windows.Forms.Label
	Friend WithEvents Label8 As System.Windows.Forms.Label
	Friend WithEvents lblCopyright As System.Windows.Forms.Label
	Friend WithEvents lblLicensedTo As System.Windows.Forms.Label
	Friend WithEvents lblLicenseKey As System.Windows.Forms.Label
    Friend WithEvents MainMenu1 As System.Windows.Forms.MainMenu
    Friend WithEvents MenuItem_Back As System.Windows.Forms.MenuItem

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents lblVersion As System.Windows.Forms.Label
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(AboutBox))
        Me.lblVersion = New System.Windows.Forms.Label
        Me.lblCopyright = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.lblLicensedTo = New System.Windows.Forms.Label
        Me.lblLicenseKey = New System.Windows.Forms.Label
        Me.Label8 = New System.Windows.Forms.Label
        Me.MainMenu1 = New System.Windows.Forms.MainMenu
        Me.MenuItem_Back = New System.Windows.Forms.MenuItem
        Me.PictureBox1 = New System.Windows.Forms.PictureBox
        '
        'lblVersion
        '
        Me.lblVersion.Font = New System.Drawing.Font("Nina", 8.25!, System.Drawing.FontStyle.Regular)
        Me.lblVersion.Location = New System.Drawing.Point(42, 60)
        Me.lblVersion.Size = New System.Drawing.Size(128, 16)
        Me.lblVersion.Text = "Version 1.0 (Build #)"
        '
        'lblCopyright
        '
        Me.lblCopyright.Font = New System.Drawing.Font("Nina", 7.0!, System.Drawing.FontStyle.Regular)
        Me.lblCopyright.Location = New System.Drawing.Point(12, 76)
        Me.lblCopyright.Size = New System.Drawing.Size(156, 24)
        Me.lblCopyright.Text = "Copyright © 2004, Fennovia Corporation. All rights reserved."
        Me.lblCopyright.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'Label3
        '
        Me.Label3.Font = New System.Drawing.Font("Tahoma", 6.75!, System.Drawing.FontStyle.Regular)
        Me.Label3.Location = New System.Drawing.Point(6, 100)
        Me.Label3.Size = New System.Drawing.Size(170, 24)
        Me.Label3.Text = "For more information about Expense Report Wizard please visit our website at:"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'Label5
        '
        Me.Label5.Font = New System.Drawing.Font("Nina", 8.25!, System.Drawing.FontStyle.Bold)
        Me.Label5.Location = New System.Drawing.Point(2, 124)
        Me.Label5.Size = New System.Drawing.Size(178, 16)
        Me.Label5.Text = "www.sample-vendor.example"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'Label4
        '
        Me.Label4.Font = New System.Drawing.Font("Tahoma", 7.0!, System.Drawing.FontStyle.Bold)
        Me.Label4.Location = New System.Drawing.Point(16, 142)
        Me.Label4.Size = New System.Drawing.Size(152, 12)
        Me.Label4.Text = "LICENSED TO"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'lblLicensedTo
        '
        Me.lblLicensedTo.Font = New System.Drawing.Font("Tahoma", 7.0!, System.Drawing.FontStyle.Regular)
        Me.lblLicensedTo.Location = New System.Drawing.Point(16, 154)
        Me.lblLicensedTo.Size = New System.Drawing.Size(152, 12)
        Me.lblLicensedTo.Text = "Anybody"
        Me.lblLicensedTo.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'lblLicenseKey
        '
        Me.lblLicenseKey.Font = New System.Drawing.Font("Tahoma", 7.0!, System.Drawing.FontStyle.Regular)
        Me.lblLicenseKey.Location = New System.Drawing.Point(16, 166)
        Me.lblLicenseKey.Size = New System.Drawing.Size(152, 12)
        Me.lblLicenseKey.Text = "1111-1111-1111-1111"
        Me.lblLicenseKey.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'Label8
        '
        Me.Label8.Font = New System.Drawing.Font("Nina", 8.0!, System.Drawing.FontStyle.Bold)
        Me.Label8.Location = New System.Drawing.Point(224, 30)
        Me.Label8.Size = New System.Drawing.Size(182, 16)
        Me.Label8.Text = "Expense Recorder for SmartPhone"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'MainMenu1
        '
        Me.MainMenu1.MenuItems.Add(Me.MenuItem_Back)
        '
        'MenuItem_Back
        '
        Me.MenuItem_Back.Text = "Back"
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Size = New System.Drawing.Size(198, 266)
        Me.PictureBox1.Visible = False
        '
        'AboutBox
        '
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.ClientSize = New System.Drawing.Size(368, 337)
        Me.Controls.Add(Me.lblCopyright)
        Me.Controls.Add(Me.lblVersion)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.lblLicensedTo)
        Me.Controls.Add(Me.lblLicenseKey)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.PictureBox1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Menu = Me.MainMenu1
        Me.Text = "About"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized

    End Sub

End Class
