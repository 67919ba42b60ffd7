Partial Class Main
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents SaveFileDialog1 As System.Windows.Forms.SaveFileDialog
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.

    'Control variables
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents lvNewExpense As System.Windows.Forms.ListView
    Friend WithEvents prgStatus As System.Windows.Forms.ProgressBar
    Friend WithEvents MenuItem_Back As System.Windows.Forms.MenuItem
    Friend WithEvents pnlExpenseItem1 As System.Windows.Forms.Panel
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents ToolBar1 As System.Windows.Forms.ToolBar
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents ToolBarButtonNew As System.Windows.Forms.ToolBarButton
    Friend WithEvents ToolBarButtonSave As System.Windows.Forms.ToolBarButton
    Friend WithEvents ToolBarButtonDelete As System.Windows.Forms.ToolBarButton
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents ilToolBarButtons As System.Windows.Forms.ImageList
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label21 As System.Windows.Forms.Label
    Friend WithEvents pnlExpenseItem2 As System.Windows.Forms.Panel
    Friend WithEvents chkBillable As System.Windows.Forms.CheckBox
    Friend WithEvents txtBusinessReason As System.Windows.Forms.TextBox
    Friend WithEvents txtDescription As System.Windows.Forms.TextBox
    Friend WithEvents MenuFile_Save As System.Windows.Forms.MenuItem
    Friend WithEvents cboClient As System.Windows.Forms.ComboBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents MenuFile_New As System.Windows.Forms.MenuItem
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents MenuFile_Delete As System.Windows.Forms.MenuItem
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents MenuHelp_About As System.Windows.Forms.MenuItem
    Friend WithEvents MenuHelp_Contents As System.Windows.Forms.MenuItem
    Friend WithEvents MenuTools_Options As System.Windows.Forms.MenuItem
    Friend WithEvents pnlExpenseItem As System.Windows.Forms.Panel
    Friend WithEvents MenuFile_Edit As System.Windows.Forms.MenuItem
    Friend WithEvents ColumnHeader3 As System.Windows.Forms.ColumnHeader
    Friend WithEvents MenuTools_Submit As System.Windows.Forms.MenuItem
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents cboCategory As System.Windows.Forms.ComboBox
    Friend WithEvents lvExpenses As System.Windows.Forms.ListView
    Friend WithEvents pnlEdit As System.Windows.Forms.Panel
    Friend WithEvents chkReceipt As System.Windows.Forms.CheckBox
    Friend WithEvents txtAmount As System.Windows.Forms.TextBox
    Friend WithEvents lblStatusMessage As System.Windows.Forms.Label
    Friend WithEvents cboPaymentMethod As System.Windows.Forms.ComboBox
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents cboCurrencyType As System.Windows.Forms.ComboBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents MenuItem6 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem8 As System.Windows.Forms.MenuItem
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents pnlExpenseItemCalculated1 As System.Windows.Forms.Panel
    Friend WithEvents txtStart As System.Windows.Forms.TextBox
    Friend WithEvents txtDate As System.Windows.Forms.TextBox
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents cboProject As System.Windows.Forms.ComboBox
    Friend WithEvents LabelReceiptSerialNumber As System.Windows.Forms.Label
    Friend WithEvents txtUnits As System.Windows.Forms.TextBox
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents lblCalculation As System.Windows.Forms.Label
    Friend WithEvents txtStop As System.Windows.Forms.TextBox

    Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(Main))
        Me.pnlNew = New System.Windows.Forms.Panel
        Me.Label17 = New System.Windows.Forms.Label
        Me.lvNewExpense = New System.Windows.Forms.ListView
        Me.ImageListExpenseCategories = New System.Windows.Forms.ImageList
        Me.pnlStatus = New System.Windows.Forms.Panel
        Me.lblStatusMessage = New System.Windows.Forms.Label
        Me.prgStatus = New System.Windows.Forms.ProgressBar
        Me.pnlHeader = New System.Windows.Forms.Panel
        Me.lblUserName = New System.Windows.Forms.Label
        Me.pnlNotConfigured = New System.Windows.Forms.Panel
        Me.Label8 = New System.Windows.Forms.Label
        Me.MainMenu1 = New System.Windows.Forms.MainMenu
        Me.MenuItem_Variable = New System.Windows.Forms.MenuItem
        Me.MenuItem_Menu = New System.Windows.Forms.MenuItem
        Me.MenuItem_Back = New System.Windows.Forms.MenuItem
        Me.MenuItem8 = New System.Windows.Forms.MenuItem
        Me.MenuFile_New = New System.Windows.Forms.MenuItem
        Me.MenuFile_Save = New System.Windows.Forms.MenuItem
        Me.MenuFile_Delete = New System.Windows.Forms.MenuItem
        Me.MenuFile_Edit = New System.Windows.Forms.MenuItem
        Me.MenuItem2 = New System.Windows.Forms.MenuItem
        Me.MenuTools_Submit = New System.Windows.Forms.MenuItem
        Me.MenuTools_Options = New System.Windows.Forms.MenuItem
        Me.MenuItem1 = New System.Windows.Forms.MenuItem
        Me.MenuItem6 = New System.Windows.Forms.MenuItem
        Me.MenuHelp_Contents = New System.Windows.Forms.MenuItem
        Me.MenuHelp_About = New System.Windows.Forms.MenuItem
        Me.MenuItem5 = New System.Windows.Forms.MenuItem
        Me.MenuFile_Exit = New System.Windows.Forms.MenuItem
        Me.pnlEdit = New System.Windows.Forms.Panel
        Me.Label18 = New System.Windows.Forms.Label
        Me.lvExpenses = New System.Windows.Forms.ListView
        Me.ColumnHeader1 = New System.Windows.Forms.ColumnHeader
        Me.ColumnHeader2 = New System.Windows.Forms.ColumnHeader
        Me.ColumnHeader3 = New System.Windows.Forms.ColumnHeader
        Me.Panel3 = New System.Windows.Forms.Panel
        Me.Label19 = New System.Windows.Forms.Label
        Me.Label6 = New System.Windows.Forms.Label
        Me.cboCategory = New System.Windows.Forms.ComboBox
        Me.chkBillable = New System.Windows.Forms.CheckBox
        Me.chkReceipt = New System.Windows.Forms.CheckBox
        Me.LabelReceiptSerialNumber = New System.Windows.Forms.Label
        Me.pnlExpenseItem1 = New System.Windows.Forms.Panel
        Me.Label21 = New System.Windows.Forms.Label
        Me.Label16 = New System.Windows.Forms.Label
        Me.txtAmount = New System.Windows.Forms.TextBox
        Me.Label10 = New System.Windows.Forms.Label
        Me.cboCurrencyType = New System.Windows.Forms.ComboBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.cboPaymentMethod = New System.Windows.Forms.ComboBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.txtDate = New System.Windows.Forms.TextBox
        Me.pnlExpenseItem2 = New System.Windows.Forms.Panel
        Me.txtDescription = New System.Windows.Forms.TextBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.txtBusinessReason = New System.Windows.Forms.TextBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.cboClient = New System.Windows.Forms.ComboBox
        Me.Label9 = New System.Windows.Forms.Label
        Me.pnlExpenseItem = New System.Windows.Forms.Panel
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label13 = New System.Windows.Forms.Label
        Me.cboProject = New System.Windows.Forms.ComboBox
        Me.pnlExpenseItemCalculated1 = New System.Windows.Forms.Panel
        Me.Label7 = New System.Windows.Forms.Label
        Me.Label11 = New System.Windows.Forms.Label
        Me.txtStart = New System.Windows.Forms.TextBox
        Me.Label12 = New System.Windows.Forms.Label
        Me.Label14 = New System.Windows.Forms.Label
        Me.txtStop = New System.Windows.Forms.TextBox
        Me.txtUnits = New System.Windows.Forms.TextBox
        Me.lblCalculation = New System.Windows.Forms.Label
        '
        'pnlNew
        '
        Me.pnlNew.BackColor = System.Drawing.Color.YellowGreen
        Me.pnlNew.Controls.Add(Me.Label17)
        Me.pnlNew.Controls.Add(Me.lvNewExpense)
        Me.pnlNew.Location = New System.Drawing.Point(190, 58)
        Me.pnlNew.Size = New System.Drawing.Size(158, 128)
        Me.pnlNew.Visible = False
        '
        'Label17
        '
        Me.Label17.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold)
        Me.Label17.Location = New System.Drawing.Point(10, 4)
        Me.Label17.Size = New System.Drawing.Size(140, 16)
        Me.Label17.Text = "New Expense"
        Me.Label17.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'lvNewExpense
        '
        Me.lvNewExpense.FullRowSelect = True
        Me.lvNewExpense.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.lvNewExpense.LargeImageList = Me.ImageListExpenseCategories
        Me.lvNewExpense.Location = New System.Drawing.Point(8, 20)
        Me.lvNewExpense.Size = New System.Drawing.Size(142, 100)
        Me.lvNewExpense.SmallImageList = Me.ImageListExpenseCategories
        Me.lvNewExpense.View = System.Windows.Forms.View.SmallIcon
        '
        'ImageListExpenseCategories
        '
        Me.ImageListExpenseCategories.Images.Add(CType(resources.GetObject("resource"), System.Drawing.Image))
        Me.ImageListExpenseCategories.ImageSize = New System.Drawing.Size(16, 16)
        '
        'pnlStatus
        '
        Me.pnlStatus.BackColor = System.Drawing.Color.YellowGreen
        Me.pnlStatus.Controls.Add(Me.lblStatusMessage)
        Me.pnlStatus.Controls.Add(Me.prgStatus)
        Me.pnlStatus.Location = New System.Drawing.Point(22, 160)
        Me.pnlStatus.Size = New System.Drawing.Size(142, 54)
        Me.pnlStatus.Visible = False
        '
        'lblStatusMessage
        '
        Me.lblStatusMessage.Font = New System.Drawing.Font("Nina", 8.25!, System.Drawing.FontStyle.Regular)
        Me.lblStatusMessage.Location = New System.Drawing.Point(8, 8)
        Me.lblStatusMessage.Size = New System.Drawing.Size(126, 16)
        Me.lblStatusMessage.Text = "Connecting..."
        '
        'prgStatus
        '
        Me.prgStatus.Location = New System.Drawing.Point(6, 30)
        Me.prgStatus.Size = New System.Drawing.Size(128, 16)
        '
        'pnlHeader
        '
        Me.pnlHeader.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.pnlHeader.Controls.Add(Me.lblUserName)
        Me.pnlHeader.Location = New System.Drawing.Point(6, 6)
        Me.pnlHeader.Size = New System.Drawing.Size(182, 38)
        '
        'lblUserName
        '
        Me.lblUserName.Font = New System.Drawing.Font("Nina", 8.25!, System.Drawing.FontStyle.Bold)
        Me.lblUserName.Location = New System.Drawing.Point(4, 24)
        Me.lblUserName.Size = New System.Drawing.Size(174, 16)
        Me.lblUserName.Text = "[USERNAME]"
        Me.lblUserName.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'pnlNotConfigured
        '
        Me.pnlNotConfigured.BackColor = System.Drawing.Color.YellowGreen
        Me.pnlNotConfigured.Controls.Add(Me.Label8)
        Me.pnlNotConfigured.Location = New System.Drawing.Point(14, 48)
        Me.pnlNotConfigured.Size = New System.Drawing.Size(156, 98)
        Me.pnlNotConfigured.Visible = False
        '
        'Label8
        '
        Me.Label8.Font = New System.Drawing.Font("Nina", 8.25!, System.Drawing.FontStyle.Regular)
        Me.Label8.Location = New System.Drawing.Point(8, 8)
        Me.Label8.Size = New System.Drawing.Size(140, 82)
        Me.Label8.Text = "The expense recorder is not configured correctly. Please verify that your usernam" & _
            "e and password are correct and you have connected and updated settings."
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'MainMenu1
        '
        Me.MainMenu1.MenuItems.Add(Me.MenuItem_Variable)
        Me.MainMenu1.MenuItems.Add(Me.MenuItem_Menu)
        '
        'MenuItem_Variable
        '
        Me.MenuItem_Variable.Text = "[VARIABLE]"
        '
        'MenuItem_Menu
        '
        Me.MenuItem_Menu.MenuItems.Add(Me.MenuItem_Back)
        Me.MenuItem_Menu.MenuItems.Add(Me.MenuItem8)
        Me.MenuItem_Menu.MenuItems.Add(Me.MenuFile_New)
        Me.MenuItem_Menu.MenuItems.Add(Me.MenuFile_Save)
        Me.MenuItem_Menu.MenuItems.Add(Me.MenuFile_Delete)
        Me.MenuItem_Menu.MenuItems.Add(Me.MenuFile_Edit)
        Me.MenuItem_Menu.MenuItems.Add(Me.MenuItem2)
        Me.MenuItem_Menu.MenuItems.Add(Me.MenuTools_Submit)
        Me.MenuItem_Menu.MenuItems.Add(Me.MenuTools_Options)
        Me.MenuItem_Menu.MenuItems.Add(Me.MenuItem1)
        Me.MenuItem_Menu.MenuItems.Add(Me.MenuItem6)
        Me.MenuItem_Menu.MenuItems.Add(Me.MenuItem5)
        Me.MenuItem_Menu.MenuItems.Add(Me.MenuFile_Exit)
        Me.MenuItem_Menu.Text = "Menu"
        '
        'MenuItem_Back
        '
        Me.MenuItem_Back.Text = "Back"
        '
        'MenuItem8
        '
        Me.MenuItem8.Text = "-"
        '
        'MenuFile_New
        '
        Me.MenuFile_New.Text = "New"
        '
        'MenuFile_Save
        '
        Me.MenuFile_Save.Text = "Save"
        '
        'MenuFile_Delete
        '
        Me.MenuFile_Delete.Text = "Delete..."
        '
        'MenuFile_Edit
        '
        Me.MenuFile_Edit.Text = "Edit..."
        '
        'MenuItem2
        '
        Me.MenuItem2.Text = "-"
        '
        'MenuTools_Submit
        '
        Me.MenuTools_Submit.Text = "Submit (0)"
        '
        'MenuTools_Options
        '
        Me.MenuTools_Options.Text = "Options..."
        '
        'MenuItem1
        '
        Me.MenuItem1.Text = "-"
        '
        'MenuItem6
        '
        Me.MenuItem6.MenuItems.Add(Me.MenuHelp_Contents)
        Me.MenuItem6.MenuItems.Add(Me.MenuHelp_About)
        Me.MenuItem6.Text = "Help"
        '
        'MenuHelp_Contents
        '
        Me.MenuHelp_Contents.Text = "Contents..."
        '
        'MenuHelp_About
        '
        Me.MenuHelp_About.Text = "About..."
        '
        'MenuItem5
        '
        Me.MenuItem5.Text = "-"
        '
        'MenuFile_Exit
        '
        Me.MenuFile_Exit.Text = "Exit"
        '
        'pnlEdit
        '
        Me.pnlEdit.BackColor = System.Drawing.Color.YellowGreen
        Me.pnlEdit.Controls.Add(Me.Label18)
        Me.pnlEdit.Controls.Add(Me.lvExpenses)
        Me.pnlEdit.Location = New System.Drawing.Point(190, 198)
        Me.pnlEdit.Size = New System.Drawing.Size(158, 128)
        Me.pnlEdit.Visible = False
        '
        'Label18
        '
        Me.Label18.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold)
        Me.Label18.Location = New System.Drawing.Point(6, 6)
        Me.Label18.Size = New System.Drawing.Size(148, 14)
        Me.Label18.Text = "Edit Expense"
        Me.Label18.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'lvExpenses
        '
        Me.lvExpenses.Columns.Add(Me.ColumnHeader1)
        Me.lvExpenses.Columns.Add(Me.ColumnHeader2)
        Me.lvExpenses.Columns.Add(Me.ColumnHeader3)
        Me.lvExpenses.FullRowSelect = True
        Me.lvExpenses.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.lvExpenses.LargeImageList = Me.ImageListExpenseCategories
        Me.lvExpenses.Location = New System.Drawing.Point(6, 22)
        Me.lvExpenses.Size = New System.Drawing.Size(148, 100)
        Me.lvExpenses.SmallImageList = Me.ImageListExpenseCategories
        Me.lvExpenses.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader1
        '
        Me.ColumnHeader1.Text = "Date"
        Me.ColumnHeader1.Width = 50
        '
        'ColumnHeader2
        '
        Me.ColumnHeader2.Text = "Category"
        Me.ColumnHeader2.Width = 60
        '
        'ColumnHeader3
        '
        Me.ColumnHeader3.Text = "Amount"
        Me.ColumnHeader3.Width = 60
        '
        'Panel3
        '
        Me.Panel3.BackColor = System.Drawing.Color.YellowGreen
        Me.Panel3.Controls.Add(Me.Label19)
        Me.Panel3.Controls.Add(Me.Label6)
        Me.Panel3.Controls.Add(Me.cboCategory)
        Me.Panel3.Location = New System.Drawing.Point(526, 198)
        Me.Panel3.Size = New System.Drawing.Size(158, 128)
        Me.Panel3.Visible = False
        '
        'Label19
        '
        Me.Label19.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold)
        Me.Label19.Location = New System.Drawing.Point(4, 4)
        Me.Label19.Size = New System.Drawing.Size(148, 16)
        Me.Label19.Text = "Attendees"
        Me.Label19.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'Label6
        '
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular)
        Me.Label6.Location = New System.Drawing.Point(6, 38)
        Me.Label6.Size = New System.Drawing.Size(48, 22)
        Me.Label6.Text = "Category:"
        Me.Label6.Visible = False
        '
        'cboCategory
        '
        Me.cboCategory.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular)
        Me.cboCategory.Location = New System.Drawing.Point(52, 36)
        Me.cboCategory.Size = New System.Drawing.Size(102, 21)
        Me.cboCategory.Visible = False
        '
        'chkBillable
        '
        Me.chkBillable.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular)
        Me.chkBillable.Location = New System.Drawing.Point(64, 94)
        Me.chkBillable.Size = New System.Drawing.Size(80, 20)
        Me.chkBillable.Text = "Billable"
        '
        'chkReceipt
        '
        Me.chkReceipt.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular)
        Me.chkReceipt.Location = New System.Drawing.Point(6, 52)
        Me.chkReceipt.Size = New System.Drawing.Size(86, 22)
        Me.chkReceipt.Text = "Have Receipt"
        '
        'LabelReceiptSerialNumber
        '
        Me.LabelReceiptSerialNumber.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold)
        Me.LabelReceiptSerialNumber.ForeColor = System.Drawing.Color.Red
        Me.LabelReceiptSerialNumber.Location = New System.Drawing.Point(96, 56)
        Me.LabelReceiptSerialNumber.Size = New System.Drawing.Size(58, 18)
        Me.LabelReceiptSerialNumber.Text = "[LabelReceiptSerialNumber]"
        '
        'pnlExpenseItem1
        '
        Me.pnlExpenseItem1.BackColor = System.Drawing.Color.YellowGreen
        Me.pnlExpenseItem1.Controls.Add(Me.Label21)
        Me.pnlExpenseItem1.Controls.Add(Me.Label16)
        Me.pnlExpenseItem1.Controls.Add(Me.txtAmount)
        Me.pnlExpenseItem1.Controls.Add(Me.Label10)
        Me.pnlExpenseItem1.Controls.Add(Me.cboCurrencyType)
        Me.pnlExpenseItem1.Controls.Add(Me.Label4)
        Me.pnlExpenseItem1.Controls.Add(Me.cboPaymentMethod)
        Me.pnlExpenseItem1.Controls.Add(Me.chkBillable)
        Me.pnlExpenseItem1.Location = New System.Drawing.Point(526, 58)
        Me.pnlExpenseItem1.Size = New System.Drawing.Size(158, 128)
        Me.pnlExpenseItem1.Visible = False
        '
        'Label21
        '
        Me.Label21.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular)
        Me.Label21.Location = New System.Drawing.Point(6, 4)
        Me.Label21.Size = New System.Drawing.Size(152, 16)
        Me.Label21.Text = "Expense"
        Me.Label21.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'Label16
        '
        Me.Label16.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular)
        Me.Label16.Location = New System.Drawing.Point(4, 70)
        Me.Label16.Size = New System.Drawing.Size(54, 18)
        Me.Label16.Text = "Payment:"
        '
        'txtAmount
        '
        Me.txtAmount.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular)
        Me.txtAmount.Location = New System.Drawing.Point(62, 22)
        Me.txtAmount.MaxLength = 20
        Me.txtAmount.Size = New System.Drawing.Size(92, 20)
        Me.txtAmount.Text = "txtAmount"
        '
        'Label10
        '
        Me.Label10.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular)
        Me.Label10.Location = New System.Drawing.Point(4, 46)
        Me.Label10.Size = New System.Drawing.Size(54, 18)
        Me.Label10.Text = "Currency:"
        '
        'cboCurrencyType
        '
        Me.cboCurrencyType.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular)
        Me.cboCurrencyType.Location = New System.Drawing.Point(62, 44)
        Me.cboCurrencyType.Size = New System.Drawing.Size(92, 21)
        '
        'Label4
        '
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular)
        Me.Label4.Location = New System.Drawing.Point(4, 24)
        Me.Label4.Size = New System.Drawing.Size(54, 18)
        Me.Label4.Text = "Amount:"
        '
        'cboPaymentMethod
        '
        Me.cboPaymentMethod.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular)
        Me.cboPaymentMethod.Location = New System.Drawing.Point(62, 68)
        Me.cboPaymentMethod.Size = New System.Drawing.Size(92, 21)
        '
        'Label2
        '
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular)
        Me.Label2.Location = New System.Drawing.Point(6, 30)
        Me.Label2.Size = New System.Drawing.Size(36, 18)
        Me.Label2.Text = "Date:"
        '
        'txtDate
        '
        Me.txtDate.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular)
        Me.txtDate.Location = New System.Drawing.Point(54, 28)
        Me.txtDate.Size = New System.Drawing.Size(98, 20)
        Me.txtDate.Text = "txtDate"
        '
        'pnlExpenseItem2
        '
        Me.pnlExpenseItem2.BackColor = System.Drawing.Color.YellowGreen
        Me.pnlExpenseItem2.Controls.Add(Me.txtDescription)
        Me.pnlExpenseItem2.Controls.Add(Me.Label5)
        Me.pnlExpenseItem2.Controls.Add(Me.txtBusinessReason)
        Me.pnlExpenseItem2.Controls.Add(Me.Label1)
        Me.pnlExpenseItem2.Location = New System.Drawing.Point(358, 198)
        Me.pnlExpenseItem2.Size = New System.Drawing.Size(158, 128)
        Me.pnlExpenseItem2.Visible = False
        '
        'txtDescription
        '
        Me.txtDescription.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular)
        Me.txtDescription.Location = New System.Drawing.Point(4, 26)
        Me.txtDescription.Size = New System.Drawing.Size(146, 20)
        Me.txtDescription.Text = "txtDescription"
        '
        'Label5
        '
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular)
        Me.Label5.Location = New System.Drawing.Point(2, 8)
        Me.Label5.Size = New System.Drawing.Size(66, 16)
        Me.Label5.Text = "Description:"
        '
        'txtBusinessReason
        '
        Me.txtBusinessReason.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular)
        Me.txtBusinessReason.Location = New System.Drawing.Point(4, 68)
        Me.txtBusinessReason.Size = New System.Drawing.Size(146, 20)
        Me.txtBusinessReason.Text = "txtBusinessReason"
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular)
        Me.Label1.Location = New System.Drawing.Point(4, 50)
        Me.Label1.Size = New System.Drawing.Size(102, 16)
        Me.Label1.Text = "Business Reason:"
        '
        'cboClient
        '
        Me.cboClient.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular)
        Me.cboClient.Location = New System.Drawing.Point(54, 76)
        Me.cboClient.Size = New System.Drawing.Size(100, 21)
        '
        'Label9
        '
        Me.Label9.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular)
        Me.Label9.Location = New System.Drawing.Point(6, 80)
        Me.Label9.Size = New System.Drawing.Size(44, 18)
        Me.Label9.Text = "Client:"
        '
        'pnlExpenseItem
        '
        Me.pnlExpenseItem.BackColor = System.Drawing.Color.YellowGreen
        Me.pnlExpenseItem.Controls.Add(Me.Label3)
        Me.pnlExpenseItem.Controls.Add(Me.txtDate)
        Me.pnlExpenseItem.Controls.Add(Me.Label2)
        Me.pnlExpenseItem.Controls.Add(Me.LabelReceiptSerialNumber)
        Me.pnlExpenseItem.Controls.Add(Me.chkReceipt)
        Me.pnlExpenseItem.Controls.Add(Me.Label9)
        Me.pnlExpenseItem.Controls.Add(Me.cboClient)
        Me.pnlExpenseItem.Controls.Add(Me.Label13)
        Me.pnlExpenseItem.Controls.Add(Me.cboProject)
        Me.pnlExpenseItem.Location = New System.Drawing.Point(358, 58)
        Me.pnlExpenseItem.Size = New System.Drawing.Size(158, 128)
        Me.pnlExpenseItem.Visible = False
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(2, 4)
        Me.Label3.Size = New System.Drawing.Size(152, 22)
        Me.Label3.Text = "New Expense"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'Label13
        '
        Me.Label13.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular)
        Me.Label13.Location = New System.Drawing.Point(6, 102)
        Me.Label13.Size = New System.Drawing.Size(44, 18)
        Me.Label13.Text = "Project:"
        '
        'cboProject
        '
        Me.cboProject.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular)
        Me.cboProject.Location = New System.Drawing.Point(54, 100)
        Me.cboProject.Size = New System.Drawing.Size(100, 21)
        '
        'pnlExpenseItemCalculated1
        '
        Me.pnlExpenseItemCalculated1.BackColor = System.Drawing.Color.YellowGreen
        Me.pnlExpenseItemCalculated1.Controls.Add(Me.Label7)
        Me.pnlExpenseItemCalculated1.Controls.Add(Me.Label11)
        Me.pnlExpenseItemCalculated1.Controls.Add(Me.txtStart)
        Me.pnlExpenseItemCalculated1.Controls.Add(Me.Label12)
        Me.pnlExpenseItemCalculated1.Controls.Add(Me.Label14)
        Me.pnlExpenseItemCalculated1.Controls.Add(Me.txtStop)
        Me.pnlExpenseItemCalculated1.Controls.Add(Me.txtUnits)
        Me.pnlExpenseItemCalculated1.Controls.Add(Me.lblCalculation)
        Me.pnlExpenseItemCalculated1.Location = New System.Drawing.Point(700, 56)
        Me.pnlExpenseItemCalculated1.Size = New System.Drawing.Size(158, 128)
        Me.pnlExpenseItemCalculated1.Visible = False
        '
        'Label7
        '
        Me.Label7.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular)
        Me.Label7.Location = New System.Drawing.Point(6, 4)
        Me.Label7.Size = New System.Drawing.Size(152, 16)
        Me.Label7.Text = "Expense"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'Label11
        '
        Me.Label11.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular)
        Me.Label11.Location = New System.Drawing.Point(4, 74)
        Me.Label11.Size = New System.Drawing.Size(56, 16)
        Me.Label11.Text = "Number:"
        '
        'txtStart
        '
        Me.txtStart.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular)
        Me.txtStart.Location = New System.Drawing.Point(64, 26)
        Me.txtStart.MaxLength = 20
        Me.txtStart.Size = New System.Drawing.Size(80, 20)
        Me.txtStart.Text = "txtStart"
        '
        'Label12
        '
        Me.Label12.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular)
        Me.Label12.Location = New System.Drawing.Point(4, 50)
        Me.Label12.Size = New System.Drawing.Size(56, 16)
        Me.Label12.Text = "End:"
        '
        'Label14
        '
        Me.Label14.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular)
        Me.Label14.Location = New System.Drawing.Point(4, 28)
        Me.Label14.Size = New System.Drawing.Size(56, 16)
        Me.Label14.Text = "Start:"
        '
        'txtStop
        '
        Me.txtStop.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular)
        Me.txtStop.Location = New System.Drawing.Point(64, 48)
        Me.txtStop.MaxLength = 20
        Me.txtStop.Size = New System.Drawing.Size(80, 20)
        Me.txtStop.Text = "txtStop"
        '
        'txtUnits
        '
        Me.txtUnits.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular)
        Me.txtUnits.Location = New System.Drawing.Point(64, 70)
        Me.txtUnits.MaxLength = 20
        Me.txtUnits.Size = New System.Drawing.Size(80, 20)
        Me.txtUnits.Text = "txtUnits"
        '
        'lblCalculation
        '
        Me.lblCalculation.Location = New System.Drawing.Point(14, 96)
        Me.lblCalculation.Size = New System.Drawing.Size(136, 22)
        Me.lblCalculation.Text = "X 0.00 = $0.00"
        '
        'Main
        '
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(1062, 333)
        Me.Controls.Add(Me.pnlExpenseItemCalculated1)
        Me.Controls.Add(Me.pnlExpenseItem)
        Me.Controls.Add(Me.pnlExpenseItem2)
        Me.Controls.Add(Me.pnlHeader)
        Me.Controls.Add(Me.pnlStatus)
        Me.Controls.Add(Me.pnlNew)
        Me.Controls.Add(Me.pnlNotConfigured)
        Me.Controls.Add(Me.pnlEdit)
        Me.Controls.Add(Me.Panel3)
        Me.Controls.Add(Me.pnlExpenseItem1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Menu = Me.MainMenu1
        Me.Text = "Expense Report Wizard"

    End Sub

    Friend WithEvents MainMenu1 As System.Windows.Forms.MainMenu
    Friend WithEvents lblUserName As System.Windows.Forms.Label
    Friend WithEvents MenuItem_Variable As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem5 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem1 As System.Windows.Forms.MenuItem
    Friend WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents pnlNew As System.Windows.Forms.Panel
    Friend WithEvents MenuFile_Exit As System.Windows.Forms.MenuItem
    Friend WithEvents pnlStatus As System.Windows.Forms.Panel
    Friend WithEvents pnlHeader As System.Windows.Forms.Panel
    Friend WithEvents pnlNotConfigured As System.Windows.Forms.Panel
    Friend WithEvents ImageListExpenseCategories As System.Windows.Forms.ImageList
    Friend WithEvents MenuItem_Menu As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem2 As System.Windows.Forms.MenuItem

End Class
