Namespace StopWatch
Partial Class frmTimeZoneChart
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    Friend WithEvents pnlChart As System.Windows.Forms.Panel

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer. 
    'Do not modify it using the code editor.
    Friend WithEvents MainMenu1 As System.Windows.Forms.MainMenu
    Friend WithEvents mnuMostLikely As System.Windows.Forms.MenuItem
    Friend WithEvents mnuMenu As System.Windows.Forms.MenuItem
    Friend WithEvents mnuBack As System.Windows.Forms.MenuItem
    Friend WithEvents mnuReset As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem1 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem4 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuUserGuide As System.Windows.Forms.MenuItem
    Friend WithEvents mnuAbout As System.Windows.Forms.MenuItem
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.pnlChart = New System.Windows.Forms.Panel
        Me.MainMenu1 = New System.Windows.Forms.MainMenu
        Me.mnuMostLikely = New System.Windows.Forms.MenuItem
        Me.mnuMenu = New System.Windows.Forms.MenuItem
        Me.mnuBack = New System.Windows.Forms.MenuItem
        Me.mnuReset = New System.Windows.Forms.MenuItem
        Me.MenuItem4 = New System.Windows.Forms.MenuItem
        Me.MenuItem1 = New System.Windows.Forms.MenuItem
        Me.mnuUserGuide = New System.Windows.Forms.MenuItem
        Me.mnuAbout = New System.Windows.Forms.MenuItem
        '
        'pnlChart
        '
        Me.pnlChart.Size = New System.Drawing.Size(176, 180)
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
        Me.mnuMenu.MenuItems.Add(Me.mnuBack)
        Me.mnuMenu.MenuItems.Add(Me.mnuReset)
        Me.mnuMenu.MenuItems.Add(Me.MenuItem4)
        Me.mnuMenu.MenuItems.Add(Me.MenuItem1)
        Me.mnuMenu.Text = "Menu"
        '
        'mnuBack
        '
        Me.mnuBack.Text = "Back"
        '
        'mnuReset
        '
        Me.mnuReset.Text = "Reset MeasureLines"
        '
        'MenuItem4
        '
        Me.MenuItem4.Text = "-"
        '
        'MenuItem1
        '
        Me.MenuItem1.MenuItems.Add(Me.mnuUserGuide)
        Me.MenuItem1.MenuItems.Add(Me.mnuAbout)
        Me.MenuItem1.Text = "Help"
        '
        'mnuUserGuide
        '
        Me.mnuUserGuide.Text = "User Guide"
        '
        'mnuAbout
        '
        Me.mnuAbout.Text = "About"
        '
        'frmTimeZoneChart
        '
        Me.Controls.Add(Me.pnlChart)
        Me.Menu = Me.MainMenu1
        Me.Text = "TimeZone Chart"

    End Sub

#End Region

End Class
End Namespace
