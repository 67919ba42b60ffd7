Namespace StopWatch
Partial Class frmMain
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Friend WithEvents MainMenu1 As System.Windows.Forms.MainMenu

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmMain))
        Me.MainMenu1 = New System.Windows.Forms.MainMenu
        Me.mnuMostLikely = New System.Windows.Forms.MenuItem
        Me.mnuMenu = New System.Windows.Forms.MenuItem
        Me.mnuStart = New System.Windows.Forms.MenuItem
        Me.mnuSplit = New System.Windows.Forms.MenuItem
        Me.mnuStop = New System.Windows.Forms.MenuItem
        Me.mnuReset = New System.Windows.Forms.MenuItem
        Me.MenuItem1 = New System.Windows.Forms.MenuItem
        Me.MenuItem3 = New System.Windows.Forms.MenuItem
        Me.mnuTimeZoneAdd = New System.Windows.Forms.MenuItem
        Me.mnuTimeZoneShow = New System.Windows.Forms.MenuItem
        Me.MenuItem2 = New System.Windows.Forms.MenuItem
        Me.MenuItem4 = New System.Windows.Forms.MenuItem
        Me.mnuUserGuide = New System.Windows.Forms.MenuItem
        Me.mnuRegistration = New System.Windows.Forms.MenuItem
        Me.MenuItem5 = New System.Windows.Forms.MenuItem
        Me.mnuAbout = New System.Windows.Forms.MenuItem
        Me.MenuItem6 = New System.Windows.Forms.MenuItem
        Me.mnuExit = New System.Windows.Forms.MenuItem
        Me.cboTimeZones = New System.Windows.Forms.ComboBox
        Me.lblTime = New System.Windows.Forms.Label
        Me.tmrUpdateTime = New System.Windows.Forms.Timer
        Me.dgrSplits = New System.Windows.Forms.DataGrid
        Me.DataGridTableStyle1 = New System.Windows.Forms.DataGridTableStyle
        Me.DataGridTextBoxColumn1 = New System.Windows.Forms.DataGridTextBoxColumn
        Me.DataGridTextBoxColumn2 = New System.Windows.Forms.DataGridTextBoxColumn
        Me.DataGridTextBoxColumn3 = New System.Windows.Forms.DataGridTextBoxColumn
        Me.mnuTimeZoneGraph = New System.Windows.Forms.MenuItem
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
        Me.mnuMenu.MenuItems.Add(Me.mnuStart)
        Me.mnuMenu.MenuItems.Add(Me.mnuSplit)
        Me.mnuMenu.MenuItems.Add(Me.mnuStop)
        Me.mnuMenu.MenuItems.Add(Me.mnuReset)
        Me.mnuMenu.MenuItems.Add(Me.MenuItem1)
        Me.mnuMenu.MenuItems.Add(Me.MenuItem3)
        Me.mnuMenu.MenuItems.Add(Me.MenuItem2)
        Me.mnuMenu.MenuItems.Add(Me.MenuItem4)
        Me.mnuMenu.MenuItems.Add(Me.MenuItem6)
        Me.mnuMenu.MenuItems.Add(Me.mnuExit)
        Me.mnuMenu.Text = "Menu"
        '
        'mnuStart
        '
        Me.mnuStart.Text = "Start"
        '
        'mnuSplit
        '
        Me.mnuSplit.Text = "Split"
        '
        'mnuStop
        '
        Me.mnuStop.Text = "Stop"
        '
        'mnuReset
        '
        Me.mnuReset.Text = "Reset"
        '
        'MenuItem1
        '
        Me.MenuItem1.Text = "-"
        '
        'MenuItem3
        '
        Me.MenuItem3.MenuItems.Add(Me.mnuTimeZoneAdd)
        Me.MenuItem3.MenuItems.Add(Me.mnuTimeZoneShow)
        Me.MenuItem3.MenuItems.Add(Me.mnuTimeZoneGraph)
        Me.MenuItem3.Text = "TimeZones"
        '
        'mnuTimeZoneAdd
        '
        Me.mnuTimeZoneAdd.Text = "Add TimeZone"
        '
        'mnuTimeZoneShow
        '
        Me.mnuTimeZoneShow.Text = "Show TimeZone"
        '
        'MenuItem2
        '
        Me.MenuItem2.Text = "-"
        '
        'MenuItem4
        '
        Me.MenuItem4.MenuItems.Add(Me.mnuUserGuide)
        Me.MenuItem4.MenuItems.Add(Me.mnuRegistration)
        Me.MenuItem4.MenuItems.Add(Me.MenuItem5)
        Me.MenuItem4.MenuItems.Add(Me.mnuAbout)
        Me.MenuItem4.Text = "Help"
        '
        'mnuUserGuide
        '
        Me.mnuUserGuide.Text = "User Guide"
        '
        'mnuRegistration
        '
        Me.mnuRegistration.Text = "Registration"
        '
        'MenuItem5
        '
        Me.MenuItem5.Text = "-"
        '
        'mnuAbout
        '
        Me.mnuAbout.Text = "About"
        '
        'MenuItem6
        '
        Me.MenuItem6.Text = "-"
        '
        'mnuExit
        '
        Me.mnuExit.Text = "Exit"
        '
        'cboTimeZones
        '
        Me.cboTimeZones.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboTimeZones.Location = New System.Drawing.Point(1, 1)
        Me.cboTimeZones.Size = New System.Drawing.Size(174, 26)
        '
        'lblTime
        '
        Me.lblTime.Location = New System.Drawing.Point(1, 28)
        Me.lblTime.Size = New System.Drawing.Size(174, 22)
        Me.lblTime.Text = "0:00:00:000"
        Me.lblTime.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'dgrSplits
        '
        Me.dgrSplits.Location = New System.Drawing.Point(1, 48)
        Me.dgrSplits.Size = New System.Drawing.Size(174, 131)
        Me.dgrSplits.TableStyles.Add(Me.DataGridTableStyle1)
        '
        'DataGridTableStyle1
        '
        Me.DataGridTableStyle1.GridColumnStyles.Add(Me.DataGridTextBoxColumn1)
        Me.DataGridTableStyle1.GridColumnStyles.Add(Me.DataGridTextBoxColumn2)
        Me.DataGridTableStyle1.GridColumnStyles.Add(Me.DataGridTextBoxColumn3)
        Me.DataGridTableStyle1.MappingName = "SplitsBase"
        '
        'DataGridTextBoxColumn1
        '
        Me.DataGridTextBoxColumn1.HeaderText = "#"
        Me.DataGridTextBoxColumn1.MappingName = "Number"
        Me.DataGridTextBoxColumn1.NullText = "(null)"
        Me.DataGridTextBoxColumn1.Width = 20
        '
        'DataGridTextBoxColumn2
        '
        Me.DataGridTextBoxColumn2.HeaderText = "Time"
        Me.DataGridTextBoxColumn2.MappingName = "TimeElapsedString"
        Me.DataGridTextBoxColumn2.NullText = "(null)"
        Me.DataGridTextBoxColumn2.Width = 64
        '
        'DataGridTextBoxColumn3
        '
        Me.DataGridTextBoxColumn3.HeaderText = "Split"
        Me.DataGridTextBoxColumn3.MappingName = "TimeElapsedSinceLastSplitString"
        Me.DataGridTextBoxColumn3.NullText = "(null)"
        Me.DataGridTextBoxColumn3.Width = 64
        '
        'mnuTimeZoneGraph
        '
        Me.mnuTimeZoneGraph.Text = "Show Graph"
        '
        'frmMain
        '
        Me.Controls.Add(Me.dgrSplits)
        Me.Controls.Add(Me.lblTime)
        Me.Controls.Add(Me.cboTimeZones)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Menu = Me.MainMenu1
        Me.Text = "StopWatch"

    End Sub

    Friend WithEvents mnuMenu As System.Windows.Forms.MenuItem
    Friend WithEvents mnuTimeZoneGraph As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem6 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem5 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuAbout As System.Windows.Forms.MenuItem
    Friend WithEvents DataGridTextBoxColumn2 As System.Windows.Forms.DataGridTextBoxColumn
    Friend WithEvents DataGridTextBoxColumn1 As System.Windows.Forms.DataGridTextBoxColumn
    Friend WithEvents mnuRegistration As System.Windows.Forms.MenuItem
    Friend WithEvents DataGridTableStyle1 As System.Windows.Forms.DataGridTableStyle
    Friend WithEvents dgrSplits As System.Windows.Forms.DataGrid
    Friend WithEvents tmrUpdateTime As System.Windows.Forms.Timer
    Friend WithEvents mnuSplit As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem3 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem1 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuReset As System.Windows.Forms.MenuItem
    Friend WithEvents mnuStop As System.Windows.Forms.MenuItem
    Friend WithEvents mnuStart As System.Windows.Forms.MenuItem
    Friend WithEvents mnuUserGuide As System.Windows.Forms.MenuItem
    Friend WithEvents lblTime As System.Windows.Forms.Label
    Friend WithEvents mnuMostLikely As System.Windows.Forms.MenuItem
    Friend WithEvents cboTimeZones As System.Windows.Forms.ComboBox
    Friend WithEvents mnuExit As System.Windows.Forms.MenuItem
    Friend WithEvents mnuTimeZoneAdd As System.Windows.Forms.MenuItem
    Friend WithEvents mnuTimeZoneShow As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem2 As System.Windows.Forms.MenuItem
    Friend WithEvents DataGridTextBoxColumn3 As System.Windows.Forms.DataGridTextBoxColumn
    Friend WithEvents MenuItem4 As System.Windows.Forms.MenuItem

End Class
End Namespace
