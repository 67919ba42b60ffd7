Imports System.IO
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' Jobs of the Expense Recorder through its own code as Main joins it, then the rules they rest on.
Public Class ExpenseRecorderTests
    Implements IClassFixture(Of ServiceFixture)
    ''' <summary>
    ''' xUnit creates this fixture once and hands the same instance to each test in the class; the
    ''' submit test reads Service.Store from it to find what the service kept.
    ''' </summary>
    Private ReadOnly Service As ServiceFixture

    Public Sub New(ByVal service As ServiceFixture)
        Me.Service = service
    End Sub

    <Fact>
    Public Sub Start_WithoutSettings_ShowsNotConfigured()
        ' With no saved settings the main form must show "NOT CONFIGURED", show the not-configured
        ' panel, and turn the variable menu item into "Options".
        Reset()
        Using m As Main = Start()
            Assert.Equal("NOT CONFIGURED", m.lblUserName.Text)
            Assert.True(m.pnlNotConfigured.Visible)
            Assert.Equal("Options", m.MenuItem_Variable.Text)
        End Using
    End Sub

    <Fact>
    Public Sub Options_Demo_ListsDemoCategories()
        Reset()
        Using m As Main = Start()
            ' The test expects two dialogs, checked by d.Shown below. It supplies a handler that
            ' confirms the Options form with its OK item, and an answer of Yes.
            Dim d As New Dialogs(Sub(f) CType(f, Options).MenuItem_OK.PerformClick(), Dialogs.Answer(DialogResult.Yes))
            m.MenuItem_Variable.PerformClick()
            Assert.Equal(2, d.Shown)
            Assert.Equal("demo", Project.MyUserName)
            ' The demo user gets exactly these three categories, in this order.
            Assert.Equal(New String() {"Meals", "Hotel", "Mileage"}, m.lvNewExpense.Items.Cast(Of ListViewItem).Select(Function(i) i.Text).ToArray())
        End Using
    End Sub

    <Fact>
    Public Sub Options_RealUser_FetchesSettingsFromService()
        Reset()
        Using m As Main = Start()
            Dim d As New Dialogs(Sub(f)
                                     CType(f, Options).txtUserName.Text = "alice"
                                     CType(f, Options).txtPassword.Text = "secret"
                                     CType(f, Options).MenuItem_OK.PerformClick()
                                 End Sub, Dialogs.Answer(DialogResult.Yes))
            m.MenuItem_Variable.PerformClick()
            ' Full name and company are joined with the company in parentheses and no space before
            ' it.
            Assert.Equal("Alice M Baker(Northwind)", m.lblUserName.Text)
            Assert.Equal("Airfare", m.lvNewExpense.Items(0).Text)
        End Using
    End Sub

    <Fact>
    Public Sub GetSettings_WrongPassword_ShowsServerErrorAndFails()
        Reset()
        ' The credentials are set on Project directly, so GetSettings runs without going through
        ' the Options form.
        Project.MyUserName = "alice" : Project.MyPassword = "wrong"
        Dim message As String = Nothing
        Dim d As New Dialogs(Sub(f)
                                 ' The dialog's private msgbox_text field is read by reflection to
                                 ' capture the message, and the dialog is then closed with OK.
                                 message = f.GetType().GetField("msgbox_text", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(f)
                                 f.DialogResult = DialogResult.OK
                             End Sub)
        ' A refused fetch returns False and must leave no settings file behind.
        Assert.False(Project.GetSettings(AppFile(Project.MySystemSettingsFileName), 0))
        Assert.StartsWith("ERROR: Invalid user name or password", message)
        Assert.False(File.Exists(AppFile(Project.MySystemSettingsFileName)))
    End Sub

    <Fact>
    Public Sub NewExpense_Ordinary_IsSavedToDataFile()
        SignIn("demo", "")
        Using m As Main = Start()
            EnterItem(m, "Meals", "12.50")
            Assert.True(m.pnlNew.Visible)
        End Using
        ' The item is read back after the form is disposed, from a data file named after the user:
        ' ExpenseReportWizard_demo.data.
        Dim saved As String = File.ReadAllText(AppFile("ExpenseReportWizard_demo.data"))
        Assert.Contains("<Amount>12.50</Amount>", saved)
        Assert.Contains("<ReceiptProvidedInd>True</ReceiptProvidedInd>", saved)
        ' Only the "DU" prefix of the receipt serial number is checked, not the whole value.
        Assert.Contains("<RecieptSerialNumber>DU", saved)
        Assert.Contains("<BusinessReason>Client meeting</BusinessReason>", saved)
        Assert.Contains("<PaymentMethodID>1</PaymentMethodID>", saved)
    End Sub

    <Fact>
    Public Sub NewExpense_EmptyAmount_StaysOnItemPage()
        SignIn("demo", "")
        Using m As Main = Start()
            Dim d As New Dialogs(Dialogs.Answer(DialogResult.OK))
            ' An empty amount shows one dialog, answered OK. The wizard then stays on the second
            ' item page with Back still enabled.
            EnterItem(m, "Meals", "")
            Assert.Equal(1, d.Shown)
            Assert.True(m.pnlExpenseItem2.Visible)
            Assert.True(m.MenuItem_Back.Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub NewExpense_Calculated_AmountIsUnitsTimesRate()
        SignIn("demo", "")
        Using m As Main = Start()
            NewItem(m, "Mileage")
            m.MenuItem_Variable.PerformClick()
            Assert.True(m.pnlExpenseItemCalculated1.Visible)
            m.txtStart.Text = "100"
            m.txtStop.Text = "145"
            ' Units are stop minus start: 145 - 100 = 45.
            Assert.Equal("45", m.txtUnits.Text)
            ' The amount is units times rate: 45 × 0.5 = 22.50. The label below shows the same
            ' rate as "X0.5".
            Assert.Equal("22.50", m.txtAmount.Text)
            Assert.Equal("X0.5=$22.50", m.lblCalculation.Text)
            ' For this category the payment method is expected to be preselected as 6.
            Assert.Equal(6, m.cboPaymentMethod.SelectedValue)
        End Using
    End Sub

    <Fact>
    Public Sub Calculated_UnitsTypedWithoutReadings_GiveAmount()
        SignIn("demo", "")
        Using m As Main = Start()
            NewItem(m, "Mileage")
            m.MenuItem_Variable.PerformClick()
            ' Typing units with no readings still gives an amount: 10 × 0.5 = 5.00.
            m.txtUnits.Text = "10"
            Assert.Equal("5.00", m.txtAmount.Text)
        End Using
    End Sub

    <Fact>
    Public Sub Back_ReturnsThroughTheItemPages()
        SignIn("demo", "")
        Using m As Main = Start()
            NewItem(m, "Meals")
            ' Two Next clicks reach the second item page. Each Back click then steps back one
            ' page, and on the first page the variable item reads "Next" again.
            m.MenuItem_Variable.PerformClick()
            m.MenuItem_Variable.PerformClick()
            Assert.True(m.pnlExpenseItem2.Visible)
            m.MenuItem_Back.PerformClick()
            Assert.True(m.pnlExpenseItem1.Visible)
            m.MenuItem_Back.PerformClick()
            Assert.True(m.pnlExpenseItem.Visible)
            Assert.Equal("Next", m.MenuItem_Variable.Text)
        End Using
    End Sub

    <Fact>
    Public Sub EditAndDelete_PendingItem()
        SignIn("demo", "")
        Using m As Main = Start()
            EnterItem(m, "Hotel", "80.00")
            m.MenuFile_Edit.PerformClick()
            Assert.Equal("Hotel", m.lvExpenses.Items(0).SubItems(1).Text)
            ' The row is focused and its ItemActivate handler is raised by name, which opens the
            ' saved item for editing with its amount 80.00.
            m.lvExpenses.Items(0).Focused = True
            Raise(m, "lvExpenses_ItemActivate")
            Assert.Equal("80.00", m.txtAmount.Text)
            Dim d As New Dialogs(Dialogs.Answer(DialogResult.Yes))
            ' Delete is answered Yes. The in-memory list must then be empty, and after the form
            ' closes the data file must hold no ExpenseItem element.
            m.MenuFile_Delete.PerformClick()
            Assert.Equal(0, Project.MyMasterExpenseItems.Count)
        End Using
        Assert.DoesNotContain("<ExpenseItem>", File.ReadAllText(AppFile("ExpenseReportWizard_demo.data")))
    End Sub

    <Fact>
    Public Sub Submit_SendsItemsToServiceAndRefreshesSettings()
        SignIn("alice", "secret")
        Using m As Main = Start()
            EnterItem(m, "Taxi", "12.50")
            NewItem(m, "Car Mileage")
            m.MenuItem_Variable.PerformClick()
            m.txtStart.Text = "100"
            ' The readings 100 to 160 give 60 units. The stored amount of 27.00 is 60 × 0.45, so
            ' this category uses a different rate from the demo "Mileage" category.
            m.txtStop.Text = "160"
            m.MenuItem_Variable.PerformClick()
            m.MenuItem_Variable.PerformClick()
            ' The submit menu text counts pending items: 2 before the submit and 0 after it.
            Assert.Equal("Submit (2) ...", m.MenuTools_Submit.Text)
            m.MenuTools_Submit.PerformClick()
            Assert.Equal("Submit (0) ...", m.MenuTools_Submit.Text)
        End Using
        ' After a successful submit the user's local data file is gone, and the service store
        ' holds the items in alice-1.xml.
        Assert.False(File.Exists(AppFile("ExpenseReportWizard_alice.data")))
        Dim stored As String = File.ReadAllText(Path.Combine(Service.Store, "alice-1.xml"))
        Assert.Contains("<Amount>12.50</Amount>", stored)
        Assert.Contains("<Amount>27.00</Amount>", stored)
        Assert.Contains("<CalcUnits>60</CalcUnits>", stored)
    End Sub

    <Fact>
    Public Sub Submit_Demo_ClearsEntries()
        SignIn("demo", "")
        Using m As Main = Start()
            EnterItem(m, "Meals", "9.00")
            Dim d As New Dialogs(Dialogs.Answer(DialogResult.OK))
            ' For the demo user, submitting shows one dialog answered OK, and the items and the
            ' data file are cleared.
            m.MenuTools_Submit.PerformClick()
            Assert.Equal(1, d.Shown)
            Assert.Equal(0, Project.MyMasterExpenseItems.Count)
        End Using
        Assert.False(File.Exists(AppFile("ExpenseReportWizard_demo.data")))
    End Sub

    <Fact>
    Public Sub Submit_Refused_KeepsItems()
        SignIn("alice", "secret")
        Using m As Main = Start()
            EnterItem(m, "Taxi", "7.00")
            ' The password is changed after sign-in so the service refuses the submit. The item
            ' must then stay both in memory and in the data file.
            Project.MyPassword = "changed"
            Dim d As New Dialogs(Dialogs.Answer(DialogResult.OK))
            m.MenuTools_Submit.PerformClick()
            Assert.Equal(1, Project.MyMasterExpenseItems.Count)
        End Using
        Assert.Contains("<Amount>7.00</Amount>", File.ReadAllText(AppFile("ExpenseReportWizard_alice.data")))
    End Sub

    <Fact>
    Public Sub HelpAbout_ShowsVersionAndUnregisteredState()
        SignIn("demo", "")
        Using m As Main = Start()
            Dim version As String = Nothing, licensee As String = Nothing
            Dim d As New Dialogs(Sub(f)
                                     version = CType(f, AboutBox).lblVersion.Text
                                     licensee = CType(f, AboutBox).lblLicensedTo.Text
                                     f.Close()
                                 End Sub)
            m.MenuHelp_About.PerformClick()
            ' The About box shows the version with its build number and the unregistered state.
            Assert.Equal("Version 1.0 (Build 0)", version)
            Assert.Equal("[NOT REGISTERED]", licensee)
        End Using
    End Sub

    <Fact>
    Public Sub HelpContents_WithoutBrowser_ShowsLaunchError()
        SignIn("demo", "")
        Using m As Main = Start()
            Dim message As String = Nothing
            Dim d As New Dialogs(Sub(f)
                                     message = f.GetType().GetField("msgbox_text", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(f)
                                     f.DialogResult = DialogResult.OK
                                 End Sub)
            m.MenuHelp_Contents.PerformClick()
            ' Opening help with no browser available shows a launch error.
            Assert.StartsWith("ERROR: Failed to launch help file.", message)
        End Using
        ' The help page is still expected to exist in the application folder.
        Assert.True(File.Exists(AppFile("index.htm")))
    End Sub

    <Fact>
    Public Sub Exit_SavesConfigAndNextStartReadsIt()
        SignIn("demo", "")
        Using m As Main = Start()
            ' On the first page after sign-in the variable item hides the form, and the
            ' configuration is saved.
            m.MenuItem_Variable.PerformClick()
            Assert.False(m.Visible)
        End Using
        ' Clearing the user name proves that the next Start reads it back from the saved
        ' configuration.
        Project.MyUserName = ""
        Using m As Main = Start()
            Assert.Equal("demo", Project.MyUserName)
            ' The double space between the two names is part of the expected text.
            Assert.Equal("Demo  User(Demo Company)", m.lblUserName.Text)
        End Using
    End Sub

    <Fact>
    Public Sub Settings_WithEmptyLists_LoadWithNothingListed()
        Reset()
        File.WriteAllText(AppFile(Project.MySystemSettingsFileName), "<ExpenseReportWizardSettings><ExpenseCategories/><Projects/><Clients/>" &
                          "<Attendees/><Locations/><CurrencyTypes/><PaymentMethods/></ExpenseReportWizardSettings>")
        ' A file with every list element present but empty loads successfully, with zero entries
        ' in each list.
        Assert.True(Project.LoadSystemSettings())
        Assert.Equal(0, Project.MyMasterExpenseCategories.Count)
        Assert.Equal(0, Project.MyMasterPaymentMethods.Count)
        File.WriteAllText(AppFile(Project.MySystemSettingsFileName), "<ExpenseReportWizardSettings><ExpenseCategories/></ExpenseReportWizardSettings>")
        ' A file with only the categories element fails to load, so at least one of the other list
        ' elements is required.
        Assert.False(Project.LoadSystemSettings())
    End Sub

    <Fact>
    Public Sub DataFile_RoundTrip_KeepsItemFields()
        Reset()
        Project.MyUserName = "demo"
        Dim item As New ExpenseItemsInfo With {.ExpenseCategoryID = 3, .Amount = 22.5D, .Description = "Trip", .ReceiptProvidedInd = True,
            .RecieptSerialNumber = "DU1", .TransactionDate = New Date(2024, 5, 6), .CalcStart = 100, .CalcEnd = 145, .CalcUnits = 45, .PaymentMethodID = 6, .Billable = True, .LocationID = 4}
        Project.MyMasterExpenseItems.Add(item)
        Assert.True(Project.SaveExpenseItemsFile())
        Assert.True(Project.LoadExpenseItemsFile())
        Dim back As ExpenseItemsInfo = Project.MyMasterExpenseItems(0)
        ' NotSame confirms the reloaded item is a new object built from the file, not the one that
        ' was added.
        Assert.NotSame(item, back)
        ' The three Calc values are converted with CDec so they compare equal to the decimal
        ' literals whatever their declared type.
        Assert.Equal(New Object() {3, 22.5D, "Trip", True, "DU1", New Date(2024, 5, 6), 100D, 145D, 45D, 6, True, 4},
                     New Object() {back.ExpenseCategoryID, back.Amount, back.Description, back.ReceiptProvidedInd, back.RecieptSerialNumber,
                                   back.TransactionDate, CDec(back.CalcStart), CDec(back.CalcEnd), CDec(back.CalcUnits), back.PaymentMethodID, back.Billable, back.LocationID})
    End Sub
End Class
