Namespace StopWatch
	Partial Class frmTimeZone
		Inherits System.Windows.Forms.Form

		'Form overrides dispose to clean up the component list.
		Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
			MyBase.Dispose(disposing)
		End Sub

		Friend WithEvents Label1 As System.Windows.Forms.Label
		Friend WithEvents txtName As System.Windows.Forms.TextBox
		Friend WithEvents MainMenu1 As System.Windows.Forms.MainMenu
		Friend WithEvents MenuItem2 As System.Windows.Forms.MenuItem
		Friend WithEvents mnuSave As System.Windows.Forms.MenuItem
		Friend WithEvents mnuCancel As System.Windows.Forms.MenuItem
		Friend WithEvents mnuDelete As System.Windows.Forms.MenuItem
		Friend WithEvents mnuMostLikely As System.Windows.Forms.MenuItem
		Friend WithEvents dgrSplits As System.Windows.Forms.DataGrid
		Friend WithEvents DataGridTableStyle1 As System.Windows.Forms.DataGridTableStyle
		Friend WithEvents DataGridTextBoxColumn1 As System.Windows.Forms.DataGridTextBoxColumn
		Friend WithEvents DataGridTextBoxColumn2 As System.Windows.Forms.DataGridTextBoxColumn
		Friend WithEvents MenuItem1 As System.Windows.Forms.MenuItem
		Friend WithEvents mnuDeleteTime As System.Windows.Forms.MenuItem
		Friend WithEvents cboTimes As System.Windows.Forms.ComboBox
		Friend WithEvents lblTimes As System.Windows.Forms.Label
		Friend WithEvents DataGridTextBoxColumn3 As System.Windows.Forms.DataGridTextBoxColumn
		Friend WithEvents MenuItem3 As System.Windows.Forms.MenuItem
		Friend WithEvents mnuShowGraph As System.Windows.Forms.MenuItem
		Friend WithEvents mnuHelp As System.Windows.Forms.MenuItem
		Friend WithEvents mnuUserGuide As System.Windows.Forms.MenuItem
		Friend WithEvents mnuAbout As System.Windows.Forms.MenuItem
		Friend WithEvents MenuItem9 As System.Windows.Forms.MenuItem

		'NOTE: The following procedure is required by the Windows Form Designer
		'It can be modified using the Windows Form Designer.  
		'Do not modify it using the code editor.
		<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
			Me.Label1 = New System.Windows.Forms.Label
			Me.txtName = New System.Windows.Forms.TextBox
			Me.MainMenu1 = New System.Windows.Forms.MainMenu
			Me.mnuMostLikely = New System.Windows.Forms.MenuItem
			Me.MenuItem2 = New System.Windows.Forms.MenuItem
			Me.mnuSave = New System.Windows.Forms.MenuItem
			Me.mnuCancel = New System.Windows.Forms.MenuItem
			Me.mnuDelete = New System.Windows.Forms.MenuItem
			Me.MenuItem1 = New System.Windows.Forms.MenuItem
			Me.mnuShowGraph = New System.Windows.Forms.MenuItem
			Me.MenuItem3 = New System.Windows.Forms.MenuItem
			Me.mnuDeleteTime = New System.Windows.Forms.MenuItem
			Me.dgrSplits = New System.Windows.Forms.DataGrid
			Me.DataGridTableStyle1 = New System.Windows.Forms.DataGridTableStyle
			Me.DataGridTextBoxColumn1 = New System.Windows.Forms.DataGridTextBoxColumn
			Me.DataGridTextBoxColumn2 = New System.Windows.Forms.DataGridTextBoxColumn
			Me.DataGridTextBoxColumn3 = New System.Windows.Forms.DataGridTextBoxColumn
			Me.cboTimes = New System.Windows.Forms.ComboBox
			Me.lblTimes = New System.Windows.Forms.Label
			Me.mnuHelp = New System.Windows.Forms.MenuItem
			Me.mnuUserGuide = New System.Windows.Forms.MenuItem
			Me.mnuAbout = New System.Windows.Forms.MenuItem
			Me.MenuItem9 = New System.Windows.Forms.MenuItem
			'
			'Label1
			'
			Me.Label1.Font = New System.Drawing.Font("Nina", 11.25!, System.Drawing.FontStyle.Bold)
			Me.Label1.Size = New System.Drawing.Size(152, 22)
			Me.Label1.Text = "Name:"
			'
			'txtName
			'
			Me.txtName.Font = New System.Drawing.Font("Nina", 8.25!, System.Drawing.FontStyle.Regular)
			Me.txtName.Location = New System.Drawing.Point(56, 1)
			Me.txtName.Size = New System.Drawing.Size(119, 21)
			Me.txtName.Text = ""
			'
			'MainMenu1
			'
			Me.MainMenu1.MenuItems.Add(Me.mnuMostLikely)
			Me.MainMenu1.MenuItems.Add(Me.MenuItem2)
			'
			'mnuMostLikely
			'
			Me.mnuMostLikely.Text = ""
			'
			'MenuItem2
			'
			Me.MenuItem2.MenuItems.Add(Me.mnuSave)
			Me.MenuItem2.MenuItems.Add(Me.mnuCancel)
			Me.MenuItem2.MenuItems.Add(Me.mnuDelete)
			Me.MenuItem2.MenuItems.Add(Me.MenuItem1)
			Me.MenuItem2.MenuItems.Add(Me.mnuShowGraph)
			Me.MenuItem2.MenuItems.Add(Me.MenuItem3)
			Me.MenuItem2.MenuItems.Add(Me.mnuDeleteTime)
			Me.MenuItem2.MenuItems.Add(Me.MenuItem9)
			Me.MenuItem2.MenuItems.Add(Me.mnuHelp)
			Me.MenuItem2.Text = "Menu"
			'
			'mnuSave
			'
			Me.mnuSave.Text = "Save"
			'
			'mnuCancel
			'
			Me.mnuCancel.Text = "Cancel"
			'
			'mnuDelete
			'
			Me.mnuDelete.Text = "Delete"
			'
			'MenuItem1
			'
			Me.MenuItem1.Text = "-"
			'
			'mnuShowGraph
			'
			Me.mnuShowGraph.Text = "Show Graph"
			'
			'MenuItem3
			'
			Me.MenuItem3.Text = "-"
			'
			'mnuDeleteTime
			'
			Me.mnuDeleteTime.Text = "Delete Time"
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
			Me.DataGridTableStyle1.MappingName = "Splits"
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
			'cboTimes
			'
			Me.cboTimes.DisplayMember = "DateClockedString"
			Me.cboTimes.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
			Me.cboTimes.Font = New System.Drawing.Font("Nina", 8.25!, System.Drawing.FontStyle.Regular)
			Me.cboTimes.Location = New System.Drawing.Point(56, 23)
			Me.cboTimes.Size = New System.Drawing.Size(119, 21)
			Me.cboTimes.ValueMember = "TimeID"
			'
			'lblTimes
			'
			Me.lblTimes.Font = New System.Drawing.Font("Nina", 11.25!, System.Drawing.FontStyle.Bold)
			Me.lblTimes.Location = New System.Drawing.Point(0, 23)
			Me.lblTimes.Size = New System.Drawing.Size(152, 22)
			Me.lblTimes.Text = "Times:"
			'
			'mnuHelp
			'
			Me.mnuHelp.MenuItems.Add(Me.mnuUserGuide)
			Me.mnuHelp.MenuItems.Add(Me.mnuAbout)
			Me.mnuHelp.Text = "Help"
			'
			'mnuUserGuide
			'
			Me.mnuUserGuide.Text = "User Guide"
			'
			'mnuAbout
			'
			Me.mnuAbout.Text = "About"
			'
			'MenuItem9
			'
			Me.MenuItem9.Text = "-"
			'
			'frmTimeZone
			'
			Me.Controls.Add(Me.cboTimes)
			Me.Controls.Add(Me.dgrSplits)
			Me.Controls.Add(Me.txtName)
			Me.Controls.Add(Me.Label1)
			Me.Controls.Add(Me.lblTimes)
			Me.Font = New System.Drawing.Font("Nina", 8.25!, System.Drawing.FontStyle.Bold)
			Me.Menu = Me.MainMenu1
			Me.Text = "TimeZone"

		End Sub

	End Class
End Namespace
