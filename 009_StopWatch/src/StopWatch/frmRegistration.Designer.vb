Namespace StopWatch
Partial Class frmRegistration
    Inherits System.Windows.Forms.Form

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents mnuMenu As System.Windows.Forms.MenuItem
    Friend WithEvents HtmlViewer As OpenNETCF.Windows.Forms.HTMLViewer
    Friend WithEvents lblLicenseKey As System.Windows.Forms.Label
    Friend WithEvents txtLicenseKey As System.Windows.Forms.TextBox
    Friend WithEvents mnuMostLikely As System.Windows.Forms.MenuItem
    Friend WithEvents mnuBack As System.Windows.Forms.MenuItem
    Friend WithEvents mnuUnlock As System.Windows.Forms.MenuItem
    Friend WithEvents mnuEnterKey As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem2 As System.Windows.Forms.MenuItem
    Friend WithEvents MainMenu1 As System.Windows.Forms.MainMenu

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.MainMenu1 = New System.Windows.Forms.MainMenu
        Me.mnuMostLikely = New System.Windows.Forms.MenuItem
        Me.mnuMenu = New System.Windows.Forms.MenuItem
        Me.mnuUnlock = New System.Windows.Forms.MenuItem
        Me.mnuBack = New System.Windows.Forms.MenuItem
        Me.HtmlViewer = New OpenNETCF.Windows.Forms.HTMLViewer
        Me.lblLicenseKey = New System.Windows.Forms.Label
        Me.txtLicenseKey = New System.Windows.Forms.TextBox
        Me.mnuEnterKey = New System.Windows.Forms.MenuItem
        Me.MenuItem2 = New System.Windows.Forms.MenuItem
        '
        'MainMenu1
        '
        Me.MainMenu1.MenuItems.Add(Me.mnuMostLikely)
        Me.MainMenu1.MenuItems.Add(Me.mnuMenu)
        '
        'mnuMostLikely
        '
        Me.mnuMostLikely.Text = ""
        '
        'mnuMenu
        '
        Me.mnuMenu.MenuItems.Add(Me.mnuEnterKey)
        Me.mnuMenu.MenuItems.Add(Me.mnuUnlock)
        Me.mnuMenu.MenuItems.Add(Me.MenuItem2)
        Me.mnuMenu.MenuItems.Add(Me.mnuBack)
        Me.mnuMenu.Text = "Menu"
        '
        'mnuUnlock
        '
        Me.mnuUnlock.Text = "Unlock"
        '
        'mnuBack
        '
        Me.mnuBack.Text = "Back"
        '
        'HtmlViewer
        '
        Me.HtmlViewer.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.HtmlViewer.Location = New System.Drawing.Point(1, 1)
        Me.HtmlViewer.Size = New System.Drawing.Size(174, 152)
        Me.HtmlViewer.Source = ""
        Me.HtmlViewer.Text = "HtmlViewer1"
        Me.HtmlViewer.Url = ""
        '
        'lblLicenseKey
        '
        Me.lblLicenseKey.Location = New System.Drawing.Point(0, 156)
        Me.lblLicenseKey.Size = New System.Drawing.Size(152, 22)
        Me.lblLicenseKey.Text = "License Key:"
        '
        'txtLicenseKey
        '
        Me.txtLicenseKey.Location = New System.Drawing.Point(104, 154)
        Me.txtLicenseKey.Size = New System.Drawing.Size(71, 25)
        Me.txtLicenseKey.Text = ""
        '
        'mnuEnterKey
        '
        Me.mnuEnterKey.Text = "Enter Key"
        '
        'MenuItem2
        '
        Me.MenuItem2.Text = "-"
        '
        'frmRegistration
        '
        Me.Controls.Add(Me.txtLicenseKey)
        Me.Controls.Add(Me.lblLicenseKey)
        Me.Controls.Add(Me.HtmlViewer)
        Me.Menu = Me.MainMenu1
        Me.Text = "Registration"

    End Sub
End Class
End Namespace
