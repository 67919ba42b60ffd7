Partial Class Options
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents MainMenu1 As System.Windows.Forms.MainMenu
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtUserName As System.Windows.Forms.TextBox
    Friend WithEvents txtPassword As System.Windows.Forms.TextBox
    Friend WithEvents MenuItem_OK As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem_Cancel As System.Windows.Forms.MenuItem
    Friend WithEvents pnlSystemInfo As System.Windows.Forms.Panel
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents lblCategories As System.Windows.Forms.Label
    Friend WithEvents lblClients As System.Windows.Forms.Label
    Friend WithEvents lblProjects As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents lblLogin As System.Windows.Forms.Label

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.txtPassword = New System.Windows.Forms.TextBox()
        Me.txtUserName = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.MainMenu1 = New System.Windows.Forms.MainMenu()
        Me.MenuItem_OK = New System.Windows.Forms.MenuItem()
        Me.MenuItem_Cancel = New System.Windows.Forms.MenuItem()
        Me.pnlSystemInfo = New System.Windows.Forms.Panel()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.lblCategories = New System.Windows.Forms.Label()
        Me.lblClients = New System.Windows.Forms.Label()
        Me.lblProjects = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.lblLogin = New System.Windows.Forms.Label()
        '
        'txtPassword
        '
        Me.txtPassword.Font = New System.Drawing.Font("Nina", 8.25!, System.Drawing.FontStyle.Regular)
        Me.txtPassword.Location = New System.Drawing.Point(86, 30)
        Me.txtPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtPassword.Size = New System.Drawing.Size(78, 21)
        Me.txtPassword.Text = "txtPassword"
        Me.txtPassword.WordWrap = False
        '
        'txtUserName
        '
        Me.txtUserName.Font = New System.Drawing.Font("Nina", 8.25!, System.Drawing.FontStyle.Regular)
        Me.txtUserName.Location = New System.Drawing.Point(86, 6)
        Me.txtUserName.Size = New System.Drawing.Size(78, 21)
        Me.txtUserName.Text = "txtUserName"
        Me.txtUserName.WordWrap = False
        '
        'Label2
        '
        Me.Label2.Font = New System.Drawing.Font("Nina", 8.25!, System.Drawing.FontStyle.Regular)
        Me.Label2.Location = New System.Drawing.Point(14, 32)
        Me.Label2.Size = New System.Drawing.Size(54, 18)
        Me.Label2.Text = "Password:"
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Nina", 8.25!, System.Drawing.FontStyle.Regular)
        Me.Label1.Location = New System.Drawing.Point(14, 8)
        Me.Label1.Size = New System.Drawing.Size(54, 18)
        Me.Label1.Text = "Username:"
        '
        'MainMenu1
        '
        Me.MainMenu1.MenuItems.Add(Me.MenuItem_OK)
        Me.MainMenu1.MenuItems.Add(Me.MenuItem_Cancel)
        '
        'MenuItem_OK
        '
        Me.MenuItem_OK.Text = "OK"
        '
        'MenuItem_Cancel
        '
        Me.MenuItem_Cancel.Text = "Cancel"
        '
        'pnlSystemInfo
        '
        Me.pnlSystemInfo.Controls.Add(Me.Label7)
        Me.pnlSystemInfo.Controls.Add(Me.lblCategories)
        Me.pnlSystemInfo.Controls.Add(Me.lblClients)
        Me.pnlSystemInfo.Controls.Add(Me.lblProjects)
        Me.pnlSystemInfo.Controls.Add(Me.Label11)
        Me.pnlSystemInfo.Controls.Add(Me.Label4)
        Me.pnlSystemInfo.Controls.Add(Me.Label6)
        Me.pnlSystemInfo.Controls.Add(Me.Label5)
        Me.pnlSystemInfo.Location = New System.Drawing.Point(4, 56)
        Me.pnlSystemInfo.Size = New System.Drawing.Size(168, 132)
        '
        'Label7
        '
        Me.Label7.Font = New System.Drawing.Font("Nina", 8.25!, System.Drawing.FontStyle.Regular)
        Me.Label7.Location = New System.Drawing.Point(4, 74)
        Me.Label7.Size = New System.Drawing.Size(72, 16)
        Me.Label7.Text = "Projects:"
        '
        'lblCategories
        '
        Me.lblCategories.Font = New System.Drawing.Font("Nina", 8.25!, System.Drawing.FontStyle.Regular)
        Me.lblCategories.Location = New System.Drawing.Point(84, 30)
        Me.lblCategories.Size = New System.Drawing.Size(72, 16)
        Me.lblCategories.Text = "lblCategories"
        '
        'lblClients
        '
        Me.lblClients.Font = New System.Drawing.Font("Nina", 8.25!, System.Drawing.FontStyle.Regular)
        Me.lblClients.Location = New System.Drawing.Point(84, 52)
        Me.lblClients.Size = New System.Drawing.Size(72, 16)
        Me.lblClients.Text = "lblClients"
        '
        'lblProjects
        '
        Me.lblProjects.Font = New System.Drawing.Font("Nina", 8.25!, System.Drawing.FontStyle.Regular)
        Me.lblProjects.Location = New System.Drawing.Point(84, 74)
        Me.lblProjects.Size = New System.Drawing.Size(72, 16)
        Me.lblProjects.Text = "lblProjects"
        '
        'Label11
        '
        Me.Label11.Font = New System.Drawing.Font("Nina", 8.25!, System.Drawing.FontStyle.Regular)
        Me.Label11.Location = New System.Drawing.Point(4, 30)
        Me.Label11.Size = New System.Drawing.Size(72, 16)
        Me.Label11.Text = "Categories:"
        '
        'Label4
        '
        Me.Label4.Font = New System.Drawing.Font("Nina", 8.25!, System.Drawing.FontStyle.Regular)
        Me.Label4.Location = New System.Drawing.Point(4, 6)
        Me.Label4.Size = New System.Drawing.Size(152, 16)
        Me.Label4.Text = "System Information:"
        '
        'Label6
        '
        Me.Label6.Font = New System.Drawing.Font("Nina", 8.25!, System.Drawing.FontStyle.Regular)
        Me.Label6.Location = New System.Drawing.Point(4, 52)
        Me.Label6.Size = New System.Drawing.Size(72, 16)
        Me.Label6.Text = "Clients:"
        '
        'Label5
        '
        Me.Label5.Font = New System.Drawing.Font("Nina", 8.25!, System.Drawing.FontStyle.Regular)
        Me.Label5.Location = New System.Drawing.Point(2, 98)
        Me.Label5.Size = New System.Drawing.Size(168, 30)
        Me.Label5.Text = "Visit www.vendor.example and login to change account settings."
        '
        'lblLogin
        '
        Me.lblLogin.Font = New System.Drawing.Font("Nina", 8.25!, System.Drawing.FontStyle.Regular)
        Me.lblLogin.Location = New System.Drawing.Point(6, 56)
        Me.lblLogin.Size = New System.Drawing.Size(172, 62)
        Me.lblLogin.Text = "Visit www.vendor.example to get your username and password, or use the u" & _
        "sername ""demo"" with a blank password for demo mode."
        '
        'Options
        '
        Me.ClientSize = New System.Drawing.Size(176, 196)
        Me.Controls.Add(Me.lblLogin)
        Me.Controls.Add(Me.txtUserName)
        Me.Controls.Add(Me.txtPassword)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.pnlSystemInfo)
        Me.Menu = Me.MainMenu1
        Me.Text = "Options"

    End Sub

#End Region

End Class
