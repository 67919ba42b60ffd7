' Runs the phone expense-entry screen: the constructor shows a splash, loads the shared background
' bitmap, builds the designer controls and hands off to AppInit, which loads configuration, binds
' the combo boxes through InitData and centres the panels. Only one top-level panel is visible at
' a time, chosen by ShowPanel, and the caption of the MenuItem_Variable soft key decides what
' MenuItem_Variable_Click does. Choosing a category or an existing row calls LoadExpenseItem,
' which fills MyEditItem and the controls; Next and Back then step through the item panels. Edits
' clear MyEditItemSaved through MakeItemDirty, and SaveItem is called before any action that
' leaves the item. Submit sends the stored data file, refreshes settings and calls InitData again
' before returning to the New panel.
Imports System.Threading
Imports System.IO
Imports System.Reflection

''' <summary>
''' The form is the whole user interface: its panels sit on top of one another and are swapped by
''' visibility instead of opening separate forms.
''' </summary>
Public Class Main
    Inherits System.Windows.Forms.Form

    'splash screen variables
    Private MySplashScreenHWND As IntPtr = Nothing
    ''' <summary>
    ''' Created when the field is initialised, so the constructor can show it at once; Main_Load
    ''' closes it and sets it to Nothing, which is what Main_Paint and UpdateLoadProgress test.
    ''' </summary>
    Private MySplashScreenForm As SplashScreen = New SplashScreen
    ''' <summary>
    ''' Every Paint handler in this form draws from this one bitmap, so panels match the form
    ''' background behind them.
    ''' </summary>
    Private MyBackgroundImage As Bitmap

    'tracking variables
    Private dtStartTimeoutStartTime As DateTime = Now
    ''' <summary>
    ''' Maps a row index in lvExpenses to the index of its item in MyMasterExpenseItems;
    ''' MenuFile_Edit_Click rebuilds it and lvExpenses_ItemActivate reads it.
    ''' </summary>
    Private MyEditItemIndexes As Hashtable
    ''' <summary>
    ''' True means the item on screen has no unsaved edits; SaveItem saves only when this is False
    ''' and an item panel is visible, and MakeItemDirty clears it.
    ''' </summary>
    Private MyEditItemSaved As Boolean = False
    ''' <summary>
    ''' Item shown on the item panels; a new item joins MyMasterExpenseItems only on its first save,
    ''' while an item opened from the list is that same list object, so a save updates it in place.
    ''' </summary>
    Private MyEditItem As ExpenseItemsInfo = Nothing
    ''' <summary>
    ''' Lets Main_Closing tell an explicit File Exit apart from other close requests, which only
    ''' return to the New panel while an item is open.
    ''' </summary>
    Private UserPressedFileExit As Boolean = False
    ''' <summary>
    ''' True while LoadExpenseItem fills the controls, so the Recalc calls raised by their
    ''' TextChanged events exit at once instead of computing from half-loaded values.
    ''' </summary>
    Private LoadingEditItem As Boolean = False

    ''' <summary>
    ''' Order matters: the splash is shown and raised before the slow work, then progress moves to
    ''' 10 and 20 here, and AppInit takes it to 40, 70, 90 and 100.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'show splash screen on top
        MySplashScreenForm.Show()
        ' Raises the focused window, just after the splash is shown, above other windows;
        ' SWP_NOSIZE Or SWP_NOMOVE keeps its size and position, so the zero coordinates are
        ' ignored.
        SetWindowPos(GetFocus(), HWND_TOPMOST, 0, 0, 0, 0, SWP_NOSIZE Or SWP_NOMOVE)
        ' Pumps pending messages so the splash paints before the constructor goes on blocking.
        Application.DoEvents()
        UpdateLoadProgress(10)

        'load background
        MyBackgroundImage = Project.LoadImage("SmartPhone - Main Screen Background.gif")

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        UpdateLoadProgress(20)

        'initialize application
        AppInit()
    End Sub

#Region " Win32 API Safe Zone "

#Region " Windows API Constants "
    ''' <summary>
    ''' Windows API values; the code in this class uses only HWND_TOPMOST, HWND_NOTOPMOST,
    ''' SWP_NOSIZE and SWP_NOMOVE, passed to SetWindowPos, where they are narrowed to Integer.
    ''' </summary>
    Private Const WS_POPUP As Long = -2147483648
    Private Const WS_BORDER As Long = 8388608
    Private Const WS_CHILD As Long = 1073741824
    Private Const WS_VISIBLE As Long = 268435456
    Private Const SWP_NOSIZE As Long = 1
    Private Const SWP_NOMOVE As Long = 2
    Private Const SWP_NOZORDER As Long = 4
    Private Const SWP_NOREDRAW As Long = 8
    Private Const SWP_NOACTIVATE As Long = 16
    Private Const SWP_FRAMECHANGED As Long = 32
    Private Const SWP_SHOWWINDOW As Long = 64
    Private Const SWP_HIDEWINDOW As Long = 128
    Private Const SWP_NOCOPYBITS As Long = 256
    Private Const SWP_NOOWNERZORDER As Long = 512
    Private Const GW_HWNDFIRST As Long = 0
    Private Const GW_HWNDLAST As Long = 1
    Private Const GW_HWNDNEXT As Long = 2
    Private Const GW_HWNDPREV As Long = 3
    Private Const GW_OWNER As Long = 4
    Private Const GW_CHILD As Long = 5
    Private Const HWND_TOPMOST As Long = -1
    Private Const HWND_NOTOPMOST As Long = -2
#End Region

#Region " Windows API Declarations "
    ''' <summary>
    ''' Platform invoke into the device core library; hWndInsertAfter takes the special z-order
    ''' values -1 and -2 here rather than a real window handle.
    ''' </summary>
    Private Declare Function SetWindowPos Lib "Coredll" (ByVal hwnd As IntPtr, ByVal hWndInsertAfter As Integer, ByVal X As Integer, ByVal Y As Integer, ByVal cx As Integer, ByVal cy As Integer, ByVal wFlags As Integer) As Integer
    Private Declare Function GetFocus Lib "Coredll" () As IntPtr
    Private Declare Function SetForegroundWindow Lib "Coredll" (ByVal hwnd As IntPtr) As Integer
#End Region

#End Region

#Region " Application Specific Area "

#Region " Variable Declarations "
    Private ImageAmountCalc As New ImageButton

#End Region

#Region " Private Enums "
    ''' <summary>
    ''' Source tag written into each saved item; MenuFile_Save_Click always stamps SmartPhone.
    ''' </summary>
    Private Enum ExpenseItemSources
        Unknown = 1
        Website = 2
        Windows = 3
        PocketPC = 4
        Palm = 5
        SmartPhone = 6
        CellPhone = 7
        BlackBerry = 8
        Linux = 9
    End Enum

    ''' <summary>
    ''' Argument to ShowPanel; each value maps to one top-level panel, and Item always opens the
    ''' first item step.
    ''' </summary>
    Private Enum DisplayPanels
        NotConfigured
        NewItem
        EditItem
        Item
        Status
    End Enum
#End Region

#Region " Private Methods "
    ''' <summary>
    ''' Rebinds the five combo boxes to the master lists and rebuilds the category list. It runs at
    ''' start-up, after Submit and after an Options change. Assigning a DataSource can move the
    ''' selection, so each combo's SelectedValue is captured first and restored only when it was not
    ''' Nothing.
    ''' </summary>
    Private Sub InitData()
        Dim currentEditExpenseCategoryID As Object
        Dim currentExpenseProjectID As Object
        Dim currentExpenseCurrencyTypeID As Object
        Dim currentExpensePaymentMethodID As Object
        Dim currentExpenseClientID As Object
        Dim ExpenseItem As ExpenseCategoryInfo
        Dim ExpenseListItem As ListViewItem

        'set cursor to waiting cursor
        Windows.Forms.Cursor.Current = Cursors.WaitCursor

        'load database for default projects.
        If LoadSystemSettings() Then
            ' On the first call no DataSource is bound yet, so this is Nothing and no restore
            ' happens.
            currentExpenseProjectID = Me.cboProject.SelectedValue
            Me.cboProject.DataSource = MyMasterProjects
            Me.cboProject.DisplayMember = "ProjectName"
            Me.cboProject.ValueMember = "ProjectID"
            If Not currentExpenseProjectID Is Nothing Then
                Me.cboProject.SelectedValue = currentExpenseProjectID
            End If

            'load database for default expense categories
            currentEditExpenseCategoryID = Me.cboCategory.SelectedValue
            Me.cboCategory.DataSource = MyMasterExpenseCategories
            Me.cboCategory.DisplayMember = "ExpenseCategoryName"
            Me.cboCategory.ValueMember = "ExpenseCategoryID"
            If Not currentEditExpenseCategoryID Is Nothing Then
                Me.cboCategory.SelectedValue = currentEditExpenseCategoryID
            End If

            'load database for default Currency Types and create currency symbol
            currentExpenseCurrencyTypeID = Me.cboCurrencyType.SelectedValue
            With Me.cboCurrencyType
                .DataSource = MyMasterCurrencyTypes
                .DisplayMember = "AbbrevWithDenom"
                .ValueMember = "CurrencyTypeID"
            End With

            If Not currentExpenseCurrencyTypeID Is Nothing Then
                Me.cboCurrencyType.SelectedValue = currentExpenseCurrencyTypeID
            End If

            'load database for default Payment Methods
            currentExpensePaymentMethodID = Me.cboPaymentMethod.SelectedValue
            With Me.cboPaymentMethod
                .DataSource = MyMasterPaymentMethods
                .DisplayMember = "Name"
                .ValueMember = "PaymentMethodID"
            End With

            If Not currentExpensePaymentMethodID Is Nothing Then
                Me.cboPaymentMethod.SelectedValue = currentExpensePaymentMethodID
            End If

            'load clients
            currentExpenseClientID = Me.cboClient.SelectedValue
            With Me.cboClient
                .DataSource = MyMasterClients
                .DisplayMember = "ClientName"
                .ValueMember = "ClientID"
            End With

            If Not currentExpenseClientID Is Nothing Then
                Me.cboClient.SelectedValue = currentExpenseClientID
            End If

            ' Appends the company in parentheses only when it is not empty, with no space before
            ' it; for example full name "A B" and company "X" give "A B(X)", and an empty company
            ' gives just "A B".
            Me.lblUserName.Text = MyMasterEmployee.FullName & CType(IIf(MyMasterCompany.CompanyName <> "", "(" & MyMasterCompany.CompanyName & ")", ""), String)

            'load expense items
            LoadExpenseItemsFile()

            'load list of expense categories on main page
            Me.lvNewExpense.Activation = ItemActivation.OneClick
            Me.lvNewExpense.Clear()
            ' Rows carry only the category name; LoadExpenseItem turns the focused text back into
            ' an ID with GetExpenseCategoryIDByName, so two categories with the same name would
            ' look alike here.
            For Each ExpenseItem In MyMasterExpenseCategories
                ExpenseListItem = New ListViewItem(ExpenseItem.ExpenseCategoryName)
                ExpenseListItem.ImageIndex = 0
                Me.lvNewExpense.Items.Add(ExpenseListItem)
            Next

            ShowPanel(DisplayPanels.NewItem)
        Else
            Me.lblUserName.Text = "NOT CONFIGURED"
            ShowPanel(DisplayPanels.NotConfigured)
        End If

        'set cursor to default
        Windows.Forms.Cursor.Current = Cursors.Default
    End Sub

    ''' <summary>
    ''' Sets the title, the soft-key caption and the focus for the requested panel, then sets every
    ''' panel's visibility and refreshes the menus. The captions set here must match the Case labels
    ''' in MenuItem_Variable_Click.
    ''' </summary>
    Private Sub ShowPanel(ByVal Panel As DisplayPanels)
        Dim panelObject As Panel

        'set menus
        Me.Menu = Me.MainMenu1

        'based on the status value, perform work
        Select Case Panel
            Case DisplayPanels.NotConfigured
                Me.Text = "Expense Report"
                panelObject = Me.pnlNotConfigured
                Me.MenuItem_Variable.Text = "Options"
            Case DisplayPanels.NewItem
                Me.Text = "New Expense"
                panelObject = Me.pnlNew
                Me.MenuItem_Variable.Text = "Exit"

                'focus on list
                Me.lvNewExpense.Focus()
            Case DisplayPanels.EditItem
                Me.Text = "Edit Expenses"
                panelObject = Me.pnlEdit
                Me.MenuItem_Variable.Text = "New"

                'focus on list
                Me.lvExpenses.Focus()
            Case DisplayPanels.Item
                ' Requires MyEditItem to be set first; the ItemActivate handlers call
                ' LoadExpenseItem before ShowPanel for that reason.
                Me.Text = GetExpenseCategoryNameByID(Me.MyEditItem.ExpenseCategoryID)
                panelObject = Me.pnlExpenseItem
                Me.MenuItem_Variable.Text = "Next"

                'focus on list
                Me.chkReceipt.Focus()
            Case DisplayPanels.Status
                Me.Text = "Updating"
                panelObject = Me.pnlStatus

                'remove menu
                Me.Menu = Nothing
            Case Else
                panelObject = Nothing
                ' Reached only for a value outside the enum.
                Throw New Exception("INTERNAL ERROR: Invalid Panel")
        End Select

        'loop through and set visibility
        Me.pnlNotConfigured.Visible = (panelObject Is Me.pnlNotConfigured)
        Me.pnlNew.Visible = (panelObject Is Me.pnlNew)
        Me.pnlEdit.Visible = (panelObject Is Me.pnlEdit)
        Me.pnlExpenseItem.Visible = (panelObject Is Me.pnlExpenseItem)
        ' The later item steps are always hidden here, so showing Item always starts at the first
        ' step.
        Me.pnlExpenseItem1.Visible = False
        Me.pnlExpenseItemCalculated1.Visible = False
        Me.pnlExpenseItem2.Visible = False
        Me.pnlStatus.Visible = (panelObject Is Me.pnlStatus)

        'disable minimize box if showing item so user
        '   doesn't accidently lose their data
        Me.MinimizeBox = panelObject IsNot Me.pnlExpenseItem

        'update menus
        UpdateMenusAndToolbar()
    End Sub

    ''' <summary>
    ''' Centres each listed panel in the area below the header. For example, form 240×320, header 40
    ''' high and a panel 200×200 give Top = (320 − 40 − 200) / 2 + 40 = 80 and Left = (240 − 200) /
    ''' 2 = 20.
    ''' </summary>
    Private Sub PositionControls()
        Dim ThisPanel As Panel
        Dim obj As Control

        'reposition header
        Me.pnlHeader.Location = New Point(0, 0)

        'loop through all controls finding only top level panels:
        For Each obj In Me.Controls
            If TypeOf obj Is Panel Then
                ThisPanel = CType(obj, Panel)
                If ThisPanel Is pnlNotConfigured Or ThisPanel Is pnlNew Or ThisPanel Is pnlEdit Or ThisPanel Is pnlExpenseItem Or ThisPanel Is pnlExpenseItem1 Or ThisPanel Is pnlExpenseItemCalculated1 Or ThisPanel Is pnlExpenseItem2 Or ThisPanel Is pnlStatus Then
                    ' CInt rounds halves to the nearest even number, so an odd remaining height
                    ' such as 81 gives 40.5 and then 40.
                    ThisPanel.Top = CInt((Me.Height - Me.pnlHeader.Height - ThisPanel.Height) / 2 + Me.pnlHeader.Height)
                    ThisPanel.Left = CInt((Me.Width - ThisPanel.Width) / 2)
                End If
            End If
        Next
    End Sub

#Region " Update Handlers "
    ''' <summary>
    ''' Switches to the Status panel, which removes the menu, and returns False after a message when
    ''' there is no connection. On failure the Status panel stays up until the caller's later
    ''' InitData shows another panel.
    ''' </summary>
    Private Function TestConnection() As Boolean

        'add initial text
        ShowPanel(DisplayPanels.Status)
        Me.lblStatusMessage.Text = "Testing Connection..."
        Application.DoEvents()
        ' Reset after DoEvents, so the bar may still show its old value while the first message
        ' paints.
        Me.prgStatus.Value = 0

        'test connection
        If Not IsInternetConnected() Then
            'update status
            Me.lblStatusMessage.Text = "No Connection"

            ' report and exit.
            MsgBox("ERROR: You do not appear to have an internet connection at this time.", MsgBoxStyle.Exclamation, "ExpenseReportWizard")
            Return False
        End If

        'everything successful.
        Return True
    End Function


    ''' <summary>
    ''' Fetches and loads the settings file, moving the bar through 33, 66, 99 and 100 and reporting
    ''' each stage in lblStatusMessage. It returns True on every path, so callers learn the outcome
    ''' only from the status text.
    ''' </summary>
    Private Function GetSettings() As Boolean
        'local variables
        Dim SettingsFile As New System.IO.FileInfo(GetAppPath() & "/" & "ExpenseReportWizardSettings.xml")

        Me.lblStatusMessage.Text = "Getting Settings..."
        Application.DoEvents()

        ' Only when this fetch succeeds does LoadSystemSettings run; otherwise the settings in
        ' memory are left as they were.
        If Project.GetSettings(SettingsFile.FullName, 0) Then

            Me.prgStatus.Value = 33
            Me.lblStatusMessage.Text = "Loading Settings..."
            Application.DoEvents()

            If LoadSystemSettings() Then
                Me.prgStatus.Value = 66
                Me.lblStatusMessage.Text = "Settings Updated"
                Application.DoEvents()
            Else
                Me.lblStatusMessage.Text = "Error Loading Settings"
                Application.DoEvents()
            End If

        Else
            Me.lblStatusMessage.Text = "Could not connect"
            Application.DoEvents()

        End If

        'update status and exit
        Me.prgStatus.Value = 99
        ' Holds the final message on screen for 1.5 seconds before the panel changes.
        Thread.Sleep(1500)
        Me.prgStatus.Value = 100

        'move focus
        ShowPanel(DisplayPanels.NewItem)

        'return
        Return True
    End Function
#End Region

#Region " Item Handling Methods "
    ''' <summary>
    ''' With no argument this builds a new item from the focused category, the current client and
    ''' project selections and the default payment method and currency. With an argument it edits
    ''' that list item. LoadingEditItem blocks Recalc while controls are filled, and MyEditItemSaved
    ''' is set True at the end, so the change events raised by filling don't leave the item marked
    ''' dirty.
    ''' </summary>
    Private Sub LoadExpenseItem(Optional ByVal ExpenseItem As ExpenseItemsInfo = Nothing)
        Me.LoadingEditItem = True
        If ExpenseItem Is Nothing Then
            ExpenseItem = New ExpenseItemsInfo
            ExpenseItem.TransactionDate = Now
            ' Needs a focused row in lvNewExpense; lvNewExpense_ItemActivate checks that before
            ' calling.
            ExpenseItem.ExpenseCategoryID = GetExpenseCategoryIDByName(Me.lvNewExpense.FocusedItem.Text)
            ' Converting SelectedValue to Integer needs a selection in the bound combo.
            ExpenseItem.ClientID = CType(Me.cboClient.SelectedValue, Integer)
            ExpenseItem.ProjectID = CType(Me.cboProject.SelectedValue, Integer)
            ExpenseItem.PaymentMethodID = MyDefaultPaymentMethodID
            ExpenseItem.CurrencyTypeID = MyDefaultCurrencyTypeID
            ExpenseItem.CreateDate = Now
        End If
        ' Assigned before the combos are set, so the currency and payment handlers see an item and
        ' may update the defaults while it loads.
        Me.MyEditItem = ExpenseItem

        'load data for edit item
        Me.cboProject.SelectedValue = ExpenseItem.ProjectID
        Me.cboCategory.SelectedValue = ExpenseItem.ExpenseCategoryID
        Me.cboClient.SelectedValue = ExpenseItem.ClientID
        Me.cboPaymentMethod.SelectedValue = ExpenseItem.PaymentMethodID
        Me.cboCurrencyType.SelectedValue = ExpenseItem.CurrencyTypeID
        Me.txtDate.Text = ExpenseItem.TransactionDate.ToString
        ' Always two decimals; for example 12.5 shows as "12.50".
        Me.txtAmount.Text = ExpenseItem.Amount.ToString("0.00")
        Me.txtDescription.Text = ExpenseItem.Description
        Me.txtBusinessReason.Text = ExpenseItem.BusinessReason
        Me.chkReceipt.Checked = ExpenseItem.ReceiptProvidedInd
        ' Set after the checkbox because changing Checked raises chkReceipt_CheckStateChanged,
        ' which would write a new serial over the stored one.
        Me.LabelReceiptSerialNumber.Text = ExpenseItem.RecieptSerialNumber
        Me.chkBillable.Checked = ExpenseItem.Billable

        'load category level details of calculated item
        Dim Category As ExpenseCategoryInfo
        ' The rate is copied from the category on each load, so a reopened item uses the
        ' category's current rate.
        Category = GetExpenseCategory(ExpenseItem.ExpenseCategoryID)
        ExpenseItem.CalcRate = Category.Rate
        Me.txtStart.Text = ExpenseItem.CalcStart.ToString
        Me.txtStop.Text = ExpenseItem.CalcEnd.ToString
        Me.txtUnits.Text = ExpenseItem.CalcUnits.ToString
        ' Calculated categories force payment method 6 and the employee's currency, overriding the
        ' defaults set above.
        If Category.Calculated Then
            ExpenseItem.PaymentMethodID = 6
            Me.cboPaymentMethod.SelectedValue = ExpenseItem.PaymentMethodID
            ExpenseItem.CurrencyTypeID = MyMasterEmployee.CurrencyTypeID
            Me.cboCurrencyType.SelectedValue = ExpenseItem.CurrencyTypeID
        End If

        'dirty fixes
        Me.MyEditItemSaved = True
        ' Cleared before Recalc, because Recalc exits at once while this flag is True.
        Me.LoadingEditItem = False

        ' Recomputes the amount from rate × units; for example rate 0.5 and 120 units give 60.00
        ' in txtAmount.
        If Category.Calculated Then
            Recalc()
        End If

    End Sub

    ''' <summary>
    ''' Called before New, Edit, Exit, Submit, Options and closing. It saves only when an item step
    ''' is visible and the item is unsaved, and returns False when that save fails so the caller
    ''' cancels its action. It returns True when there was nothing to save or the save worked.
    ''' </summary>
    Private Function SaveItem() As Boolean
        Dim HandledItem As Boolean = False

        'save current item if it is not saved
        Try
            If (Me.pnlExpenseItem.Visible Or Me.pnlExpenseItem1.Visible _
                    Or Me.pnlExpenseItemCalculated1.Visible Or Me.pnlExpenseItem2.Visible) _
                    And Not Me.MyEditItemSaved Then
                ' Reuses the menu handler, which shows its own error and leaves MyEditItemSaved
                ' False when a conversion fails.
                Me.MenuFile_Save_Click(Me, New EventArgs)
                If Not Me.MyEditItemSaved Then
                    ' The failed save disabled Back; it stays usable so the entry can be corrected.
                    Me.MenuItem_Back.Enabled = Not Me.pnlExpenseItem.Visible
                    Return False
                End If
            End If
            HandledItem = True
        Catch ex As Exception
            ' Any exception reaches the caller as a generic INTERNAL ERROR exception.
            Throw New Exception("INTERNAL ERROR: There was a problem saving the current item.")
        End Try

        'return SUCCESS
        Return HandledItem
    End Function

    'used by many update events to force a save before item is needed
    Private Sub MakeItemDirty()
        'guard - we are already dirty
        If MyEditItemSaved And Not MenuFile_Save.Enabled Then
            'mark dirty and update toolbar
            MyEditItemSaved = False
            ' Runs only on the first edit after a load or save, when the item is still marked
            ' saved and Save is off; later edits find Save already enabled and do nothing.
            UpdateMenusAndToolbar()
        End If
    End Sub
#End Region

#Region " Menu Updates "
    ''' <summary>
    ''' Recomputes menu states from panel visibility and MyEditItemSaved. It always disables Back,
    ''' so code that wants Back enabled must set it after this call.
    ''' </summary>
    Private Sub UpdateMenusAndToolbar()
        'sometimes the menu takes a moment to initilize
        If Not Me.Menu Is Nothing Then
            'update text
            Me.MenuTools_Submit.Text = "Submit (" & MyMasterExpenseItems.Count & ") ..."
            Me.MenuTools_Submit.Enabled = Not Me.pnlNotConfigured.Visible

            ' Save is on only while an item step is visible and the item has unsaved edits.
            Me.MenuFile_Save.Enabled = (Me.pnlExpenseItem.Visible Or Me.pnlExpenseItem1.Visible _
                    Or Me.pnlExpenseItemCalculated1.Visible Or Me.pnlExpenseItem2.Visible) And Not Me.MyEditItemSaved
            ' New is off on the New panel itself and while not configured.
            Me.MenuFile_New.Enabled = Not Me.pnlNew.Visible And Not Me.pnlNotConfigured.Visible
            ' Delete is on for any item step; MenuFile_Delete_Click deletes a stored item but only
            ' discards a new one.
            Me.MenuFile_Delete.Enabled = Me.pnlExpenseItem.Visible Or Me.pnlExpenseItem1.Visible Or Me.pnlExpenseItemCalculated1.Visible Or Me.pnlExpenseItem2.Visible
            Me.MenuFile_Edit.Enabled = Not Me.pnlNotConfigured.Visible

            'also disable bar buttons as needed
            Me.MenuItem_Back.Enabled = False
        End If

    End Sub
#End Region

#End Region

#Region " Properites "
    ''' <summary>
    ''' Moves the splash progress bar during construction and pumps messages so it repaints; once
    ''' Main_Load clears the splash reference, calls do nothing.
    ''' </summary>
    Public Sub UpdateLoadProgress(ByVal NewPercent As Integer)
        If Not Me.MySplashScreenForm Is Nothing Then
            Me.MySplashScreenForm.ProgressBar1.Value = NewPercent
            Application.DoEvents()
        End If
    End Sub
#End Region

#Region " Event Handlers "
#Region " Edit Events "
    Private Sub txtDescription_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDescription.GotFocus

    End Sub

    Private Sub txtDescription_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDescription.LostFocus

    End Sub

    Private Sub txtBusinessReason_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtBusinessReason.LostFocus

    End Sub

    Private Sub txtBusinessReason_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtBusinessReason.GotFocus

    End Sub

    Private Sub txtAmount_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtAmount.LostFocus

    End Sub

    ''' <summary>
    ''' Switches the keypad to number entry and selects all the text, so the first key replaces the
    ''' old amount.
    ''' </summary>
    Private Sub txtAmount_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtAmount.GotFocus
        SPInputMode.SetInputMode(txtAmount, SPInputMode.InputMode.Numbers)
        Me.txtAmount.SelectionStart = 0
        Me.txtAmount.SelectionLength = Me.txtAmount.Text.Length
    End Sub

    ''' <summary>
    ''' Checking builds a serial from the employee's two initials and the unpadded day, hour and
    ''' minute; for example initials "AB" on day 5 at 14:07 give "AB5147". Unchecking clears it.
    ''' </summary>
    Private Sub chkReceipt_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkReceipt.CheckStateChanged
        If Me.chkReceipt.Checked Then
            Me.LabelReceiptSerialNumber.Text = Strings.Left(MyMasterEmployee.FirstName, 1) & Strings.Left(MyMasterEmployee.LastName, 1) & Now.ToString("dHm")
        Else
            Me.LabelReceiptSerialNumber.Text = ""
        End If
        MakeItemDirty()
    End Sub
#End Region

#Region " MakeItemDirty Events "
    ''' <summary>
    ''' Each edit control below routes its change event to MakeItemDirty, so any change enables
    ''' Save.
    ''' </summary>
    Private Sub txtDescription_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDescription.TextChanged
        MakeItemDirty()
    End Sub

    Private Sub txtDate_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDate.TextChanged
        MakeItemDirty()
    End Sub

    Private Sub cboCategory_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboCategory.SelectedIndexChanged
        MakeItemDirty()
    End Sub

    Private Sub cboClient_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboClient.SelectedIndexChanged
        MakeItemDirty()
    End Sub

    Private Sub cboProject_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboProject.SelectedIndexChanged
        MakeItemDirty()
    End Sub

    Private Sub txtAmount_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtAmount.TextChanged
        MakeItemDirty()
    End Sub

    ''' <summary>
    ''' When SelectedValue is an ID rather than a bound CurrencyTypesInfo object and the open item's
    ''' category isn't calculated, the choice becomes the default currency for the next new item.
    ''' Calculated categories leave the default alone because LoadExpenseItem forces the employee's
    ''' currency for them.
    ''' </summary>
    Private Sub cboCurrencyType_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboCurrencyType.SelectedIndexChanged

        'guard - not loaded
        If Not TypeOf cboCurrencyType.SelectedValue Is CurrencyTypesInfo Then
            'if a new item and value not set
            If Me.MyEditItem Is Nothing Then
                'ignore
            Else
                Dim Category As ExpenseCategoryInfo = GetExpenseCategory(Me.MyEditItem.ExpenseCategoryID)
                If Not Category Is Nothing AndAlso Not Category.Calculated Then
                    ' Stored as an Integer because LoadExpenseItem copies MyDefaultCurrencyTypeID
                    ' straight into new items.
                    MyDefaultCurrencyTypeID = CType(Me.cboCurrencyType.SelectedValue, Integer)
                End If
            End If
        End If

        MakeItemDirty()
    End Sub

    ''' <summary>
    ''' Same rule as the currency handler: the payment method chosen for a non-calculated item
    ''' becomes MyDefaultPaymentMethodID for the next new item.
    ''' </summary>
    Private Sub cboPaymentMethod_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboPaymentMethod.SelectedIndexChanged

        'guard - not loaded
        If Not TypeOf cboPaymentMethod.SelectedValue Is ExpenseItemPaymentMethodsInfo Then

            If Me.MyEditItem Is Nothing Then
                'ignore
            Else
                Dim Category As ExpenseCategoryInfo = GetExpenseCategory(Me.MyEditItem.ExpenseCategoryID)
                If Not Category Is Nothing AndAlso Not Category.Calculated Then
                    MyDefaultPaymentMethodID = CType(Me.cboPaymentMethod.SelectedValue, Integer)
                End If
            End If

        End If

        MakeItemDirty()

    End Sub

    Private Sub chkBillable_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkBillable.CheckStateChanged
        MakeItemDirty()
    End Sub

    Private Sub txtBusinessReason_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtBusinessReason.TextChanged
        MakeItemDirty()
    End Sub
#End Region

#Region " Button Select Handler Events "
    ''' <summary>
    ''' Acts on the soft key's current caption. Next moves from the first step to the amount step,
    ''' plain or calculated by category, then to the description step, where the caption becomes
    ''' Done. Done and New both go through MenuFile_New_Click, which saves first.
    ''' </summary>
    Private Sub MenuItem_Variable_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem_Variable.Click
        'local variables
        Dim Category As ExpenseCategoryInfo

        'determine which button was clicked based on context
        Select Case MenuItem_Variable.Text
            Case "Next"
                'if no item selected, ignore.
                If Me.MyEditItem Is Nothing Then Return

                'get category information
                Category = GetExpenseCategory(Me.MyEditItem.ExpenseCategoryID)

                'get panel
                If Me.pnlExpenseItem.Visible Then
                    Me.pnlExpenseItem.Visible = False

                    'show appropriate panel
                    If Category.Calculated Then
                        ' Calculated categories take start and stop readings instead of a typed
                        ' amount.
                        Me.pnlExpenseItemCalculated1.Visible = True
                        Me.txtStart.Focus()
                    Else
                        Me.pnlExpenseItem1.Visible = True
                        Me.txtAmount.Focus()
                    End If

                    'change text
                    Me.MenuItem_Variable.Text = "Next"

                    'turn on back button
                    Me.MenuItem_Back.Enabled = True
                ElseIf Me.pnlExpenseItem1.Visible Or Me.pnlExpenseItemCalculated1.Visible Then
                    Me.pnlExpenseItem1.Visible = False
                    Me.pnlExpenseItemCalculated1.Visible = False
                    Me.pnlExpenseItem2.Visible = True
                    Me.txtDescription.Focus()
                    Me.MenuItem_Variable.Text = "Done"

                    'turn on back button
                    Me.MenuItem_Back.Enabled = True
                End If
            Case "Done"
                ' MenuFile_New_Click calls SaveItem, so Done stays on the item when the save
                ' fails.
                Me.MenuFile_New_Click(sender, e)
            Case "New"
                Me.MenuFile_New_Click(sender, e)
            Case "Options"
                Me.MenuTools_Options_Click(sender, e)
            Case "Exit"
                Me.MenuFile_Exit_Click(sender, e)
            Case Else
                MsgBox("INTERNAL ERROR: Unknown Button Context.", MsgBoxStyle.Critical, "SmartPhone ExpenseReportWizard")
        End Select

    End Sub
#End Region

#Region " Amount Handler Events "
    ''' <summary>
    ''' Maps the phone keypad: "*" or "." appends one decimal point at the end and moves the caret
    ''' there; "#" and other non-digits are swallowed; Backspace passes through. For example "12"
    ''' then "*" gives "12.", and a second "*" changes nothing. The point is always appended at the
    ''' end, wherever the caret was.
    ''' </summary>
    Private Sub txtAmount_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtAmount.KeyPress
        If e.KeyChar = "*" Or e.KeyChar = "." Then
            If Me.txtAmount.Text.IndexOf(".") = -1 Then
                Me.txtAmount.Text = Me.txtAmount.Text & "."
                Me.txtAmount.SelectionStart = Me.txtAmount.Text.Length
            End If
            e.Handled = True
        ElseIf e.KeyChar = "#" Then
            e.Handled = True
        ElseIf e.KeyChar = ControlChars.Back Then
            'allow backspace
            Exit Sub
        ElseIf Not Char.IsDigit(e.KeyChar) Then
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Walks the item steps in reverse: the amount step returns to the first step with Back off,
    ''' and the description step returns to the plain or calculated amount step according to the
    ''' category.
    ''' </summary>
    Private Sub MenuItem_Back_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem_Back.Click
        'guard - no item
        If Me.MyEditItem Is Nothing Then Exit Sub
        Dim Category As ExpenseCategoryInfo = GetExpenseCategory(Me.MyEditItem.ExpenseCategoryID)

        If Me.pnlExpenseItem1.Visible Or Me.pnlExpenseItemCalculated1.Visible Then
            Me.pnlExpenseItem.Visible = True
            Me.pnlExpenseItem1.Visible = False
            Me.pnlExpenseItemCalculated1.Visible = False
            Me.pnlExpenseItem2.Visible = False
            Me.chkReceipt.Focus()
            Me.MenuItem_Variable.Text = "Next"

            'focus on back button
            Me.MenuItem_Back.Enabled = False
        ElseIf Me.pnlExpenseItem2.Visible Then
            Me.pnlExpenseItem.Visible = False

            'show appropriate panel
            If Category.Calculated Then
                Me.pnlExpenseItemCalculated1.Visible = True
                Me.txtStart.Focus()
            Else
                Me.pnlExpenseItem1.Visible = True
                Me.txtAmount.Focus()
            End If

            'change to show back button
            Me.pnlExpenseItem2.Visible = False
            Me.MenuItem_Variable.Text = "Next"

            'focus on back button
            Me.MenuItem_Back.Enabled = True
        End If

    End Sub
#End Region

#Region " Calc Amount Handler Events "
    ''' <summary>
    ''' Reads the start and stop readings with Val, where non-numeric text gives 0 and "12abc" gives
    ''' 12. Units are derived only when start is non-zero and below stop. For calculated categories
    ''' the amount is Rate × units. Writing txtUnits and txtAmount raises their TextChanged
    ''' handlers, which call Recalc again and compute the same values.
    ''' </summary>
    Private Sub Recalc()
        Dim Category As ExpenseCategoryInfo

        'guard - no item selected
        If MyEditItem Is Nothing Or LoadingEditItem Then Exit Sub

        'get category info
        Category = GetExpenseCategory(MyEditItem.ExpenseCategoryID)

        'get units if set
        Me.MyEditItem.CalcStart = Val(Me.txtStart.Text)
        Me.MyEditItem.CalcEnd = Val(Me.txtStop.Text)

        'set units if start was set
        If Me.MyEditItem.CalcStart <> 0 And Me.MyEditItem.CalcStart < Me.MyEditItem.CalcEnd Then
            Me.MyEditItem.CalcUnits = Me.MyEditItem.CalcEnd - Me.MyEditItem.CalcStart
            Me.txtUnits.Text = Me.MyEditItem.CalcUnits.ToString
            Me.txtUnits.Enabled = False
        End If

        'if calculated, force calc
        If Category.Calculated Then
            ' Units are read back from the text box, so a typed value counts when no readings were
            ' given, and the box is re-enabled for calculated categories.
            Me.MyEditItem.CalcUnits = Val(Me.txtUnits.Text)
            Me.txtUnits.Enabled = True

            Me.MyEditItem.Amount = CType(Category.Rate * Me.MyEditItem.CalcUnits, Decimal)

            'show figures on screen
            Me.txtAmount.Text = Me.MyEditItem.Amount.ToString("0.00")

            'update caption
            Me.lblCalculation.Text = "X" & Category.Rate.ToString & "=" & Me.MyEditItem.Amount.ToString("$#,###,###,##0.00")
        End If

        'repaint item
        Me.Invalidate()
    End Sub
    ''' <summary>
    ''' Recalc runs before MakeItemDirty, so the amount is current when Save becomes enabled; the
    ''' Stop and Units handlers below do the same.
    ''' </summary>
    Private Sub txtStart_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtStart.TextChanged
        Recalc()
        MakeItemDirty()
    End Sub

    Private Sub txtStop_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtStop.TextChanged
        Recalc()
        MakeItemDirty()
    End Sub
    Private Sub txtUnits_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtUnits.TextChanged
        Recalc()
        MakeItemDirty()
    End Sub

    ''' <summary>
    ''' Same keypad rules as txtAmount_KeyPress, applied to the start reading.
    ''' </summary>
    Private Sub txtStart_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtStart.KeyPress
        If e.KeyChar = "*" Or e.KeyChar = "." Then
            If Me.txtStart.Text.IndexOf(".") = -1 Then
                Me.txtStart.Text = Me.txtStart.Text & "."
                Me.txtStart.SelectionStart = Me.txtStart.Text.Length
            End If
            e.Handled = True
        ElseIf e.KeyChar = "#" Then
            e.Handled = True
        ElseIf e.KeyChar = ControlChars.Back Then
            'allow backspace
            Exit Sub
        ElseIf Not Char.IsDigit(e.KeyChar) Then
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Same keypad rules as txtAmount_KeyPress, applied to the stop reading.
    ''' </summary>
    Private Sub txtStop_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtStop.KeyPress
        If e.KeyChar = "*" Or e.KeyChar = "." Then
            If Me.txtStop.Text.IndexOf(".") = -1 Then
                Me.txtStop.Text = Me.txtStop.Text & "."
                Me.txtStop.SelectionStart = Me.txtStop.Text.Length
            End If
            e.Handled = True
        ElseIf e.KeyChar = "#" Then
            e.Handled = True
        ElseIf e.KeyChar = ControlChars.Back Then
            'allow backspace
            Exit Sub
        ElseIf Not Char.IsDigit(e.KeyChar) Then
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Same keypad rules as txtAmount_KeyPress, applied to the units.
    ''' </summary>
    Private Sub txtUnits_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtUnits.KeyPress
        If e.KeyChar = "*" Or e.KeyChar = "." Then
            If Me.txtUnits.Text.IndexOf(".") = -1 Then
                Me.txtUnits.Text = Me.txtUnits.Text & "."
                Me.txtUnits.SelectionStart = Me.txtUnits.Text.Length
            End If
            e.Handled = True
        ElseIf e.KeyChar = "#" Then
            e.Handled = True
        ElseIf e.KeyChar = ControlChars.Back Then
            'allow backspace
            Exit Sub
        ElseIf Not Char.IsDigit(e.KeyChar) Then
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Number entry with everything selected, as in txtAmount_GotFocus; the Stop and Start handlers
    ''' below do the same.
    ''' </summary>
    Private Sub txtUnits_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtUnits.GotFocus
        SPInputMode.SetInputMode(txtUnits, SPInputMode.InputMode.Numbers)
        Me.txtUnits.SelectionStart = 0
        Me.txtUnits.SelectionLength = Me.txtUnits.Text.Length
    End Sub

    Private Sub txtStop_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtStop.GotFocus
        SPInputMode.SetInputMode(txtStop, SPInputMode.InputMode.Numbers)
        Me.txtStop.SelectionStart = 0
        Me.txtStop.SelectionLength = Me.txtStop.Text.Length
    End Sub

    Private Sub txtStart_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtStart.GotFocus
        SPInputMode.SetInputMode(txtStart, SPInputMode.InputMode.Numbers)
        Me.txtStart.SelectionStart = 0
        Me.txtStart.SelectionLength = Me.txtStart.Text.Length
    End Sub

#End Region

#Region " Menu Handler Events "
    ''' <summary>
    ''' Goes back to the category list only after SaveItem succeeds; a failed save keeps the item on
    ''' screen.
    ''' </summary>
    Private Sub MenuFile_New_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuFile_New.Click

        'guard - if save failed, cancel opperation
        If Not SaveItem() Then Exit Sub

        ShowPanel(DisplayPanels.NewItem)

    End Sub

    ''' <summary>
    ''' Copies every control into MyEditItem, appends it to MyMasterExpenseItems on its first save,
    ''' writes the items file and marks the item saved. When MyEditItem is Nothing or a conversion
    ''' fails, the Catch shows the message. Finally refreshes the menus, so Save switches off on
    ''' success and stays on after a failure.
    ''' </summary>
    Private Sub MenuFile_Save_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuFile_Save.Click

        'create a new item to hold new data
        Try

            ' Amount, date and reading texts are converted strictly before any field changes.
            ' Empty or non-numeric text throws, the Catch shows the message, and MyEditItemSaved
            ' stays False.
            Dim NewAmount As Decimal = CType(Me.txtAmount.Text, Decimal)
            Dim NewTransactionDate As Date = CType(Me.txtDate.Text, Date)
            Dim NewCalcUnits As Decimal = CType(Me.txtUnits.Text, Decimal)
            Dim NewCalcStart As Decimal = CType(Me.txtStart.Text, Decimal)
            Dim NewCalcEnd As Decimal = CType(Me.txtStop.Text, Decimal)

            'load new record
            With Me.MyEditItem
                ' Report and item IDs are reset to -1 on every save, including for items opened
                ' from the list.
                .ExpenseReportID = -1
                .ExpenseReportItemID = -1
                .ExpenseCategoryID = CType(Me.cboCategory.SelectedValue, Integer)
                .Amount = NewAmount
                .Description = Me.txtDescription.Text
                .ReceiptProvidedInd = Me.chkReceipt.Checked
                .RecieptSerialNumber = Me.LabelReceiptSerialNumber.Text
                .ExpenseItemSourceID = ExpenseItemSources.SmartPhone
                .ClientID = CType(Me.cboClient.SelectedValue, Integer)
                .ProjectID = CType(Me.cboProject.SelectedValue, Integer)
                .LastModifiedDate = Now
                .LastModifiedByID = MyMasterEmployee.EmployeeID
                .TransactionDate = NewTransactionDate
                .CurrencyTypeID = CType(Me.cboCurrencyType.SelectedValue, Integer)
                .PaymentMethodID = CType(Me.cboPaymentMethod.SelectedValue, Integer)
                .BusinessReason = Me.txtBusinessReason.Text
                .Billable = Me.chkBillable.Checked
                .ApprovalDate = Now
                ' Approval fields are written again on every save, like the IDs above.
                .ApprovalStatusID = 1
                .ApprovedByID = -1
                .CalcUnits = NewCalcUnits
                .CalcStart = NewCalcStart
                .CalcEnd = NewCalcEnd

            End With

            'add item to list
            If MyMasterExpenseItems.IndexOf(Me.MyEditItem) = -1 Then
                MyMasterExpenseItems.Add(Me.MyEditItem)
            End If

            'save data
            SaveExpenseItemsFile()

            'mark saved
            Me.MyEditItemSaved = True

        Catch ex As Exception
            MsgBox("ERROR: " & ex.Message)
        Finally
            UpdateMenusAndToolbar()
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds lvExpenses with one row per stored item: date as "M/d", category name and amount as
    ''' "$0.00"; for example 7 March with 5 gives "3/7" and "$5.00". MyEditItemIndexes records each
    ''' row's list index for lvExpenses_ItemActivate.
    ''' </summary>
    Private Sub MenuFile_Edit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuFile_Edit.Click
        'guard - if save failed, cancel opperation
        If Not SaveItem() Then Exit Sub

        lvExpenses.Activation = ItemActivation.OneClick
        Me.lvExpenses.Items.Clear()
        MyEditItemIndexes = New Hashtable
        Dim item As ExpenseItemsInfo
        For Each item In MyMasterExpenseItems
            Dim ExpenseListItem As New ListViewItem(item.TransactionDate.ToString("M/d"))
            ExpenseListItem.SubItems.Add(GetExpenseCategoryNameByID(item.ExpenseCategoryID))
            ExpenseListItem.SubItems.Add(item.Amount.ToString("$0.00"))
            ExpenseListItem.ImageIndex = 0
            Me.lvExpenses.Items.Add(ExpenseListItem)
            ' Hashtable.Add throws on a duplicate key; row indexes are unique because the list
            ' view was cleared above.
            MyEditItemIndexes.Add(ExpenseListItem.Index, MyMasterExpenseItems.IndexOf(item))
        Next
        ShowPanel(DisplayPanels.EditItem)
    End Sub

    ''' <summary>
    ''' For an item already in the list, confirmation removes it, rewrites the file and returns to
    ''' New. For an unsaved new item it only discards it. MyEditItemSaved is set True in both cases
    ''' so a later SaveItem has nothing to save.
    ''' </summary>
    Private Sub MenuFile_Delete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuFile_Delete.Click

        'delete item
        If (Me.pnlExpenseItem.Visible Or Me.pnlExpenseItem1.Visible _
                Or Me.pnlExpenseItemCalculated1.Visible Or Me.pnlExpenseItem2.Visible) And MyMasterExpenseItems.IndexOf(Me.MyEditItem) <> -1 Then
            If MsgBox("Are you sure you want to delete the current expense item?", MsgBoxStyle.YesNo Or MsgBoxStyle.Question, "SmartPhone Expense Recorder") = vbYes Then
                MyMasterExpenseItems.Remove(Me.MyEditItem)
                Me.MyEditItem = Nothing

                'mark saved
                Me.MyEditItemSaved = True

                'save changes
                SaveExpenseItemsFile()

                'display possible cancel
                ShowPanel(DisplayPanels.NewItem)
            End If
        ElseIf Me.pnlExpenseItem.Visible Or Me.pnlExpenseItem1.Visible Or Me.pnlExpenseItemCalculated1.Visible Or Me.pnlExpenseItem2.Visible Then
            If MsgBox("Are you sure you want to cancel the current expense item?", MsgBoxStyle.YesNo Or MsgBoxStyle.Question, "SmartPhone Expense Recorder") = vbYes Then
                Me.MyEditItemSaved = True
                Me.MyEditItem = Nothing
                'display possible cancel
                ShowPanel(DisplayPanels.NewItem)
            End If

        End If

    End Sub

    ''' <summary>
    ''' The flag lets Main_Closing finish the close instead of returning to the New panel.
    ''' </summary>
    Private Sub MenuFile_Exit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuFile_Exit.Click

        'guard - if save failed, cancel opperation
        If Not SaveItem() Then Exit Sub

        'just exit
        Me.UserPressedFileExit = True
        Me.Close()

    End Sub

    ''' <summary>
    ''' Saves any open item, then sends the data file and refreshes settings. The demo check
    ''' compares the upper-cased user name and the password; in demo mode the data file is deleted
    ''' instead of sent. Every path ends in InitData and the New panel, which restores the menu
    ''' removed by the Status panel.
    ''' </summary>
    Private Sub MenuTools_Submit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuTools_Submit.Click
        'local variables
        Dim IsDemoUser As Boolean = (MyUserName.ToUpper = "DEMO") And (MyPassword = "")
        Dim HasClearedDemoUserData As Boolean = False

        'save any open item
        If Not SaveItem() Then Exit Sub

        'if item does not exist:
        If MyMasterExpenseItems.Count = 0 Then
            'ask if they want to go ahead and reload anyway.
            If MsgBox("You have no items waiting to be submitted. Would you like to connect and update settings anyway?", MsgBoxStyle.YesNo Or MsgBoxStyle.Question, "SmartPhone ExpenseReportWizard") = MsgBoxResult.No Then
                'user canceled
                Exit Sub
            End If
        End If

        'set inital text
        Me.prgStatus.Value = 0
        ShowPanel(DisplayPanels.Status)
        Me.lblStatusMessage.Text = "Testing Connection..."
        Application.DoEvents()

        'test connection
        If Not IsInternetConnected() Then

            'update status
            Me.lblStatusMessage.Text = "No Connection"
            Application.DoEvents()
            Me.prgStatus.Value = 99
            MsgBox("ERROR: You do not appear to have an internet connection at this time.", MsgBoxStyle.Exclamation, "ExpenseReportWizard")

        Else

            'test for file, and if it exists, send data
            Me.prgStatus.Value = 33
            Me.lblStatusMessage.Text = "Sending Collected Data..."
            Application.DoEvents()
            If IsDemoUser Then
                'if file does exist:
                If File.Exists(GetAppPath() & "/ExpenseReportWizard_" & MyUserName & ".data") Then
                    Me.lblStatusMessage.Text = "DEMO MODE - Clearing Entries..."
                    Application.DoEvents()

                    'instead of sending data, delete it so it appears to clear data 
                    MyMasterExpenseItems.Clear()
                    Dim ReportFile As System.IO.FileInfo
                    ReportFile = New System.IO.FileInfo(GetAppPath() & "/ExpenseReportWizard_" & MyUserName & ".data")
                    If Not ReportFile Is Nothing Then
                        ReportFile.Delete()
                        'mark that we deleted the demo account's data so that we can warn the user
                        HasClearedDemoUserData = True
                    End If
                End If
            Else
                'if file does exist:
                If File.Exists(GetAppPath() & "/ExpenseReportWizard_" & MyUserName & ".data") Then
                    ' SubmitData returning -1 means failure: the list and file are kept for a
                    ' later attempt; any other result clears both.
                    If SubmitData(GetAppPath() & "/ExpenseReportWizard_" & MyUserName & ".data") <> -1 Then
                        'if last send was successful, clear it out, or it has already been sent.
                        MyMasterExpenseItems.Clear()
                        Dim ReportFile As System.IO.FileInfo
                        ReportFile = New System.IO.FileInfo(GetAppPath() & "/ExpenseReportWizard_" & MyUserName & ".data")
                        If Not ReportFile Is Nothing Then
                            ReportFile.Delete()
                        End If
                    Else
                        Me.lblStatusMessage.Text = "ERROR: Send Data Failed!"
                        Application.DoEvents()
                    End If
                Else
                    Me.lblStatusMessage.Text = "No new data to submit..."
                    Application.DoEvents()
                    ' Holds the message on screen for 1.5 seconds before the settings stage.
                    Thread.Sleep(1500)
                End If
            End If

            'get settings - output status info to screen

            Dim settingsFile As New System.IO.FileInfo(GetAppPath() & "/" & "ExpenseReportWizardSettings.xml")
            Me.lblStatusMessage.Text = "Getting Settings..."
            Application.DoEvents()
            If Project.GetSettings(settingsFile.FullName, 0) Then

                'load system settings - output status information to screen
                Me.lblStatusMessage.Text = "Loading Settings..."
                Application.DoEvents()
                Me.prgStatus.Value = 66
                If LoadSystemSettings() Then
                    Me.lblStatusMessage.Text = "Settings Updated"
                Else
                    Me.lblStatusMessage.Text = "Error Loading Settings"
                End If
                Application.DoEvents()
            Else
                Me.lblStatusMessage.Text = "Could not connect"
                Application.DoEvents()
            End If

            'exit process
            Me.prgStatus.Value = 99
            ' Demo users who lost stored entries get an explanation instead of the usual pause.
            If IsDemoUser And HasClearedDemoUserData Then
                Me.prgStatus.Value = 100
                MsgBox("You are currently running the Expense Recorder in Demo mode." & vbNewLine & vbNewLine & "The entries that were stored have been cleared.", MsgBoxStyle.Information, "ExpenseReportWizard")
            Else
                Thread.Sleep(1500)
                Me.prgStatus.Value = 100

            End If

        End If

        'reload combos
        InitData()

        'change mode
        ShowPanel(DisplayPanels.NewItem)


    End Sub

    ''' <summary>
    ''' Saves any open item, then shows the Options dialog. After OK, a changed user name or
    ''' password, or a missing settings file, leads to an offer to connect and fetch settings, and
    ''' InitData then rebinds the combos.
    ''' </summary>
    Private Sub MenuTools_Options_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuTools_Options.Click
        'guard - if save failed, cancel opperation
        If Not SaveItem() Then Exit Sub

        'change cursor and show dialog
        Cursor.Current = Cursors.WaitCursor
        Dim OptionsDialog As New Options
        Dim oldUserName As String = MyUserName
        Dim oldPassword As String = MyPassword

        'initialize form with current values
        OptionsDialog.InitDialog(0)

        'set cursor back to default
        Cursor.Current = Cursors.Default

        'save data
        OptionsDialog.ShowDialog()
        If OptionsDialog.DialogResult = Windows.Forms.DialogResult.OK And _
                (oldUserName & oldPassword <> MyUserName & MyPassword Or _
                Not IO.File.Exists(GetAppPath() & "\" & "ExpenseReportWizardSettings.xml")) Then
            ' In Visual Basic a string compared with Nothing is compared as an empty string, so
            ' this holds when the two credentials together have any text.
            If MyUserName & MyPassword <> Nothing Then
                If MsgBox("Would you like to connect now and update settings?", MsgBoxStyle.YesNo Or MsgBoxStyle.Question, "SmartPhone ExpenseReportWizard") = MsgBoxResult.Yes Then

                    'test connection
                    If TestConnection() Then
                        'get settings and update values
                        GetSettings()

                    End If

                End If
            End If
            ' Runs whenever the condition above held, even if the user declined to connect.
            InitData()
        End If
    End Sub

    ''' <summary>
    ''' Builds the path to index.htm in the folder of the running assembly, turning its CodeBase URI
    ''' into a local path, and starts the process named below with that file as its argument. On
    ''' failure it shows GetLastError in hex and decimal; for example 2 gives "0x00000002" and
    ''' "(2)".
    ''' </summary>
    Private Sub MenuHelp_Contents_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuHelp_Contents.Click
        'start processing
        Cursor.Current = Cursors.WaitCursor

        Dim thisAssembly As [Assembly]
        Dim fname As String
        Dim uri As String
        Dim FileInfo As FileInfo
        Dim ProccessName As String
        Dim HelpProcess As Project.ProcessInfo

        'find file
        thisAssembly = System.Reflection.Assembly.GetExecutingAssembly()
        fname = Path.GetDirectoryName(New Uri(thisAssembly.GetName.CodeBase).LocalPath) & Path.DirectorySeparatorChar
        uri = "index.htm"
        FileInfo = New FileInfo(fname & uri)

        'find default proccess
        ProccessName = "iexplore.exe"

        'start process
        HelpProcess = New Project.ProcessInfo
        ' The returned thread and process handles are closed at once; the launched process keeps
        ' running.
        If (CreateProcess(ProccessName, FileInfo.FullName, HelpProcess, False)) Then
            Cursor.Current = Cursors.Default
            CloseHandle(HelpProcess.hThread)
            CloseHandle(HelpProcess.hProcess)
        Else
            Cursor.Current = Cursors.Default
            MessageBox.Show(String.Format("ERROR: Failed to launch help file." & vbLf & "System Error = 0x{0:X8}" & vbLf & "({0})", GetLastError()))
        End If
    End Sub

    Private Sub MenuHelp_About_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuHelp_About.Click
        'rig cursor
        Cursor.Current = Cursors.WaitCursor

        'load form
        Dim AboutBoxForm As New AboutBox
        Cursor.Current = Cursors.Default

        'show form
        AboutBoxForm.ShowDialog()

    End Sub

    ''' <summary>
    ''' Maps the toolbar buttons onto the matching File menu handlers.
    ''' </summary>
    Private Sub ToolBar1_ButtonClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs) Handles ToolBar1.ButtonClick
        'see which button is calling
        If e.Button Is ToolBarButtonNew Then Me.MenuFile_New_Click(sender, e)
        If e.Button Is ToolBarButtonSave Then Me.MenuFile_Save_Click(sender, e)
        If e.Button Is ToolBarButtonDelete Then Me.MenuFile_Delete_Click(sender, e)
    End Sub

#End Region

#Region " SmartPhone ListView Handler Events "
    ''' <summary>
    ''' A tap on a category starts a new item built from that category.
    ''' </summary>
    Private Sub lvNewExpense_ItemActivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvNewExpense.ItemActivate

        'guard - no item selected
        If Me.lvNewExpense.FocusedItem Is Nothing Then Return

        'load item and show screen
        LoadExpenseItem()
        ShowPanel(DisplayPanels.Item)

    End Sub

    ''' <summary>
    ''' Looks up the tapped row in MyEditItemIndexes to get the list index, then loads that list
    ''' object, so edits apply to the stored item.
    ''' </summary>
    Private Sub lvExpenses_ItemActivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvExpenses.ItemActivate

        'guard - no item selected
        If Me.lvExpenses.FocusedItem Is Nothing Then Return

        'load item and show screen
        LoadExpenseItem(CType(MyMasterExpenseItems(CInt(MyEditItemIndexes.Item(Me.lvExpenses.FocusedItem.Index))), ExpenseItemsInfo))
        ShowPanel(DisplayPanels.Item)

    End Sub
#End Region

#Region " Form Panel Draw Background Events "
    Private Sub pnlBill_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs)
        Dim r As Rectangle
        With CType(sender, Panel)
            r = New Rectangle(.Location.X, .Location.Y, .Size.Width, .Height)
        End With
        e.Graphics.DrawImage(MyBackgroundImage, 0, 0, r, GraphicsUnit.Pixel)
        PaintLabels(sender, e, MyBackgroundImage)
    End Sub

    Private Sub Panel1_Paint1(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs)
        Dim r As Rectangle
        With CType(sender, Panel)
            r = New Rectangle(.Location.X, .Location.Y, .Size.Width, .Height)
        End With
        e.Graphics.DrawImage(MyBackgroundImage, 0, 0, r, GraphicsUnit.Pixel)
        PaintLabels(sender, e, MyBackgroundImage)
    End Sub

    Private Sub pnlDetails_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs)
        Dim r As Rectangle
        With CType(sender, Panel)
            r = New Rectangle(.Location.X, .Location.Y, .Size.Width, .Height)
        End With
        e.Graphics.DrawImage(MyBackgroundImage, 0, 0, r, GraphicsUnit.Pixel)
        PaintLabels(sender, e, MyBackgroundImage)
    End Sub

    Private Sub pnlDetailsReturn_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs)
        Dim r As Rectangle
        With CType(sender, Panel)
            r = New Rectangle(.Location.X, .Location.Y, .Size.Width, .Height)
        End With
        e.Graphics.DrawImage(MyBackgroundImage, 0, 0, r, GraphicsUnit.Pixel)
        PaintLabels(sender, e, MyBackgroundImage)
    End Sub
#End Region

#Region " Form Event Handlers "
    ''' <summary>
    ''' Closing the splash and setting it to Nothing enables Main_Paint and makes UpdateLoadProgress
    ''' do nothing.
    ''' </summary>
    Private Sub Main_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'set menus
        Me.Menu = Me.MainMenu1

        'unload splashscreen
        Me.MySplashScreenForm.Close()
        Me.MySplashScreenForm = Nothing

        'update menus/toolbars
        UpdateMenusAndToolbar()

    End Sub

    ''' <summary>
    ''' Records the time of each activation.
    ''' </summary>
    Private Sub Main_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        Me.dtStartTimeoutStartTime = Now
    End Sub

    ''' <summary>
    ''' Copies only the clip rectangle from the bitmap at the same coordinates, so bitmap pixels map
    ''' one to one onto form pixels.
    ''' </summary>
    Private Sub Main_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
        'if still splash screen, quit. We are not ready to paint yet!
        If Not MySplashScreenForm Is Nothing Then Exit Sub

        'paint main background
        If Not MyBackgroundImage Is Nothing Then
            e.Graphics.DrawImage(MyBackgroundImage, e.ClipRectangle, e.ClipRectangle, GraphicsUnit.Pixel)

            PaintLabels(Me, e, MyBackgroundImage)
        End If
    End Sub

    ''' <summary>
    ''' A failed save cancels the close. A close while an item step is visible, other than File
    ''' Exit, also cancels and returns to New. Only a close that goes through calls
    ''' Project.SaveConfigFile.
    ''' </summary>
    Private Sub Main_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        'save expense item
        If Not SaveItem() Then
            e.Cancel = True
            Exit Sub
        End If

        'are you sure?
        If (Me.pnlExpenseItem.Visible Or Me.pnlExpenseItem1.Visible Or Me.pnlExpenseItemCalculated1.Visible Or Me.pnlExpenseItem2.Visible) And Not Me.UserPressedFileExit Then
            e.Cancel = True
            ShowPanel(DisplayPanels.NewItem)
        Else
            'Otherwise, see if save is required.
            Project.SaveConfigFile()
        End If
    End Sub
#End Region

#End Region

#Region " SmartPhone Panel Groups "

    ''' <summary>
    ''' Draws the slice of the background under the panel's own bounds at the panel's origin, so the
    ''' panel blends with the form; for example a panel at (20, 80) sized 200×150 copies bitmap
    ''' region x 20–220, y 80–230.
    ''' </summary>
    Private Sub pnlNew_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles pnlNew.Paint
        Dim r As Rectangle
        With CType(sender, Panel)
            r = New Rectangle(.Location.X, .Location.Y, .Size.Width, .Height)
        End With
        e.Graphics.DrawImage(MyBackgroundImage, 0, 0, r, GraphicsUnit.Pixel)
        PaintLabels(sender, e, MyBackgroundImage)
    End Sub

    ''' <summary>
    ''' Same background-slice drawing as pnlNew_Paint; the item-step and status panels below repeat
    ''' it.
    ''' </summary>
    Private Sub pnlExpenseItem1_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles pnlExpenseItem1.Paint
        Dim r As Rectangle
        With CType(sender, Panel)
            r = New Rectangle(.Location.X, .Location.Y, .Size.Width, .Height)
        End With
        e.Graphics.DrawImage(MyBackgroundImage, 0, 0, r, GraphicsUnit.Pixel)
        PaintLabels(sender, e, MyBackgroundImage)
    End Sub

    Private Sub pnlExpenseItem2_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles pnlExpenseItem2.Paint
        Dim r As Rectangle
        With CType(sender, Panel)
            r = New Rectangle(.Location.X, .Location.Y, .Size.Width, .Height)
        End With
        e.Graphics.DrawImage(MyBackgroundImage, 0, 0, r, GraphicsUnit.Pixel)
        PaintLabels(sender, e, MyBackgroundImage)
    End Sub

    Private Sub pnlExpenseItemCalculated1_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles pnlExpenseItemCalculated1.Paint
        Dim r As Rectangle
        With CType(sender, Panel)
            r = New Rectangle(.Location.X, .Location.Y, .Size.Width, .Height)
        End With
        e.Graphics.DrawImage(MyBackgroundImage, 0, 0, r, GraphicsUnit.Pixel)
        PaintLabels(sender, e, MyBackgroundImage)
    End Sub

    Private Sub pnlEdit_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles pnlEdit.Paint
        Dim r As Rectangle
        With CType(sender, Panel)
            r = New Rectangle(.Location.X, .Location.Y, .Size.Width, .Height)
        End With
        e.Graphics.DrawImage(MyBackgroundImage, 0, 0, r, GraphicsUnit.Pixel)
        PaintLabels(sender, e, MyBackgroundImage)
    End Sub

    Private Sub pnlExpenseItem_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles pnlExpenseItem.Paint
        Dim r As Rectangle
        With CType(sender, Panel)
            r = New Rectangle(.Location.X, .Location.Y, .Size.Width, .Height)
        End With
        e.Graphics.DrawImage(MyBackgroundImage, 0, 0, r, GraphicsUnit.Pixel)
        PaintLabels(sender, e, MyBackgroundImage)
    End Sub

    ''' <summary>
    ''' The header sits at (0, 0) after PositionControls, so it copies the top-left of the bitmap.
    ''' </summary>
    Private Sub pnlHeader_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles pnlHeader.Paint
        Dim r As Rectangle
        With CType(sender, Panel)
            r = New Rectangle(.Location.X, .Location.Y, .Size.Width, .Height)
        End With
        e.Graphics.DrawImage(MyBackgroundImage, 0, 0, r, GraphicsUnit.Pixel)
        PaintLabels(sender, e, MyBackgroundImage)
    End Sub

    Private Sub pnlNotConfigured_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles pnlNotConfigured.Paint
        Dim r As Rectangle
        With CType(sender, Panel)
            r = New Rectangle(.Location.X, .Location.Y, .Size.Width, .Height)
        End With
        e.Graphics.DrawImage(MyBackgroundImage, 0, 0, r, GraphicsUnit.Pixel)
        PaintLabels(sender, e, MyBackgroundImage)
    End Sub

    Private Sub pnlStatus_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles pnlStatus.Paint
        Dim r As Rectangle
        With CType(sender, Panel)
            r = New Rectangle(.Location.X, .Location.Y, .Size.Width, .Height)
        End With
        e.Graphics.DrawImage(MyBackgroundImage, 0, 0, r, GraphicsUnit.Pixel)
        PaintLabels(sender, e, MyBackgroundImage)
    End Sub

#End Region

#Region " Initlization Methods "

    ''' <summary>
    ''' Loads the configuration and binds the data while the splash shows progress. A failed load
    ''' shows an error but does not stop start-up; InitData then shows the NotConfigured panel when
    ''' settings don't load. PositionControls runs last, after the panels have their contents.
    ''' </summary>
    Private Sub AppInit()
        Me.UpdateLoadProgress(40)
        If Not LoadConfigFile() Then
            ' Clears the topmost flag set in the constructor before the error box is shown.
            SetWindowPos(GetFocus(), HWND_NOTOPMOST, 0, 0, 0, 0, SWP_NOSIZE Or SWP_NOMOVE)
            Cursor.Current = Cursors.Default
            MsgBox("ERROR: Could not load configuration file", MsgBoxStyle.Critical, "SmartPhone ExpenseReportWizard")
            ' The wait cursor comes back because start-up continues after the message.
            Cursor.Current = Cursors.WaitCursor
        End If

        Me.UpdateLoadProgress(70)
        Me.InitData()

        'update position for resize
        Me.UpdateLoadProgress(90)
        PositionControls()
        Me.UpdateLoadProgress(100)

    End Sub
#End Region

#End Region

End Class
