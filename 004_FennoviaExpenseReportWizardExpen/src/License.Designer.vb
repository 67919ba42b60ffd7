<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class License
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(License))
        Me.lblVersion = New System.Windows.Forms.Label
        Me.lblCopyright = New System.Windows.Forms.Label
        Me.Label8 = New System.Windows.Forms.Label
        Me.MainMenu1 = New System.Windows.Forms.MainMenu
        Me.txtLicenseKey1 = New System.Windows.Forms.TextBox
        Me.txtLicenseKey2 = New System.Windows.Forms.TextBox
        Me.txtLicenseKey3 = New System.Windows.Forms.TextBox
        Me.txtLicenseKey4 = New System.Windows.Forms.TextBox
        Me.txtLicensedTo = New System.Windows.Forms.TextBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.MenuItem_OK = New System.Windows.Forms.MenuItem
        Me.MenuItem_Cancel = New System.Windows.Forms.MenuItem
        '
        'lblVersion
        '
        Me.lblVersion.Font = New System.Drawing.Font("Nina", 8.25!, System.Drawing.FontStyle.Regular)
        Me.lblVersion.Location = New System.Drawing.Point(4, 22)
        Me.lblVersion.Size = New System.Drawing.Size(166, 16)
        Me.lblVersion.Text = "Version 1.0 (Build #)"
        Me.lblVersion.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'lblCopyright
        '
        Me.lblCopyright.Font = New System.Drawing.Font("Tahoma", 7.0!, System.Drawing.FontStyle.Regular)
        Me.lblCopyright.Location = New System.Drawing.Point(26, 38)
        Me.lblCopyright.Size = New System.Drawing.Size(124, 24)
        Me.lblCopyright.Text = "Copyright © 2004, Fennovia Corporation. All rights reserved."
        Me.lblCopyright.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'Label8
        '
        Me.Label8.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.Label8.Location = New System.Drawing.Point(4, 6)
        Me.Label8.Size = New System.Drawing.Size(166, 16)
        Me.Label8.Text = "SmartPhone ExpenseReportWizard"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'MainMenu1
        '
        Me.MainMenu1.MenuItems.Add(Me.MenuItem_OK)
        Me.MainMenu1.MenuItems.Add(Me.MenuItem_Cancel)
        '
        'txtLicenseKey1
        '
        Me.txtLicenseKey1.Font = New System.Drawing.Font("Nina", 8.25!, System.Drawing.FontStyle.Regular)
        Me.txtLicenseKey1.Location = New System.Drawing.Point(14, 126)
        Me.txtLicenseKey1.Size = New System.Drawing.Size(34, 21)
        Me.txtLicenseKey1.Text = "txtLicenseKey1"
        '
        'txtLicenseKey2
        '
        Me.txtLicenseKey2.Font = New System.Drawing.Font("Nina", 8.25!, System.Drawing.FontStyle.Regular)
        Me.txtLicenseKey2.Location = New System.Drawing.Point(50, 126)
        Me.txtLicenseKey2.Size = New System.Drawing.Size(34, 21)
        Me.txtLicenseKey2.Text = "txtLicenseKey2"
        '
        'txtLicenseKey3
        '
        Me.txtLicenseKey3.Font = New System.Drawing.Font("Nina", 8.25!, System.Drawing.FontStyle.Regular)
        Me.txtLicenseKey3.Location = New System.Drawing.Point(86, 126)
        Me.txtLicenseKey3.Size = New System.Drawing.Size(34, 21)
        Me.txtLicenseKey3.Text = "txtLicenseKey3"
        '
        'txtLicenseKey4
        '
        Me.txtLicenseKey4.Font = New System.Drawing.Font("Nina", 8.25!, System.Drawing.FontStyle.Regular)
        Me.txtLicenseKey4.Location = New System.Drawing.Point(122, 126)
        Me.txtLicenseKey4.Size = New System.Drawing.Size(34, 21)
        Me.txtLicenseKey4.Text = "txtLicenseKey4"
        '
        'txtLicensedTo
        '
        Me.txtLicensedTo.Font = New System.Drawing.Font("Nina", 8.25!, System.Drawing.FontStyle.Regular)
        Me.txtLicensedTo.Location = New System.Drawing.Point(14, 86)
        Me.txtLicensedTo.Size = New System.Drawing.Size(144, 21)
        Me.txtLicensedTo.Text = "txtLicensedTo"
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Nina", 8.25!, System.Drawing.FontStyle.Regular)
        Me.Label1.Location = New System.Drawing.Point(14, 68)
        Me.Label1.Size = New System.Drawing.Size(126, 16)
        Me.Label1.Text = "Licensed To:"
        '
        'Label2
        '
        Me.Label2.Font = New System.Drawing.Font("Nina", 8.25!, System.Drawing.FontStyle.Regular)
        Me.Label2.Location = New System.Drawing.Point(14, 108)
        Me.Label2.Size = New System.Drawing.Size(126, 16)
        Me.Label2.Text = "License Key:"
        '
        'MenuItem_OK
        '
        Me.MenuItem_OK.Text = "OK"
        '
        'MenuItem_Cancel
        '
        Me.MenuItem_Cancel.Text = "Cancel"
        '
        'License
        '
        Me.Controls.Add(Me.lblCopyright)
        Me.Controls.Add(Me.lblVersion)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.txtLicenseKey1)
        Me.Controls.Add(Me.txtLicenseKey2)
        Me.Controls.Add(Me.txtLicenseKey3)
        Me.Controls.Add(Me.txtLicenseKey4)
        Me.Controls.Add(Me.txtLicensedTo)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Menu = Me.MainMenu1
        Me.Text = "License"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized

    End Sub

#End Region

    Friend WithEvents lblVersion As System.Windows.Forms.Label
    Friend WithEvents MenuItem_Cancel As System.Windows.Forms.MenuItem
    Friend WithEvents lblCopyright As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents txtLicensedTo As System.Windows.Forms.TextBox
    Friend WithEvents MainMenu1 As System.Windows.Forms.MainMenu
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents MenuItem_OK As System.Windows.Forms.MenuItem
    Friend WithEvents txtLicenseKey1 As System.Windows.Forms.TextBox
    Friend WithEvents txtLicenseKey2 As System.Windows.Forms.TextBox
    Friend WithEvents txtLicenseKey3 As System.Windows.Forms.TextBox
    Friend WithEvents txtLicenseKey4 As System.Windows.Forms.TextBox

End Class
