Namespace StopWatch
Partial Public Class frmHelp
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents mnuMenu As System.Windows.Forms.MenuItem
    Friend WithEvents MainMenu1 As System.Windows.Forms.MainMenu
    Friend WithEvents mnuBack As System.Windows.Forms.MenuItem
    Friend WithEvents HtmlViewer As OpenNETCF.Windows.Forms.HTMLViewer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.HtmlViewer = New OpenNETCF.Windows.Forms.HTMLViewer
        Me.MainMenu1 = New System.Windows.Forms.MainMenu
        Me.mnuBack = New System.Windows.Forms.MenuItem
        Me.mnuMenu = New System.Windows.Forms.MenuItem
        '
        'HtmlViewer
        '
        Me.HtmlViewer.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.HtmlViewer.Location = New System.Drawing.Point(1, 1)
        Me.HtmlViewer.Size = New System.Drawing.Size(174, 178)
        Me.HtmlViewer.Source = ""
        Me.HtmlViewer.Text = "HtmlViewer1"
        Me.HtmlViewer.Url = ""
        '
        'MainMenu1
        '
        Me.MainMenu1.MenuItems.Add(Me.mnuBack)
        Me.MainMenu1.MenuItems.Add(Me.mnuMenu)
        '
        'mnuBack
        '
        Me.mnuBack.Text = "Back"
        '
        'mnuMenu
        '
        Me.mnuMenu.Enabled = False
        Me.mnuMenu.Text = ""
        '
        'frmHelp
        '
        Me.Controls.Add(Me.HtmlViewer)
        Me.Menu = Me.MainMenu1

    End Sub

End Class
End Namespace
