''' <summary>
''' Options dialog for the stored username and password. On load it keeps a copy of the stored
''' credentials, shows them, and fills count labels from the Project master lists. OK runs
''' SaveConfiguration, which calls ValidateOptions, writes the text boxes back to Project and saves
''' the config file; the form closes only when that returns True. A credential change that passes
''' the prompts also clears every master list and deletes the cached settings file.
''' </summary>
Public Class Options

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Credentials as they were at load; ValidateOptions compares the text boxes against these to
    ''' detect a change.
    ''' </summary>
    Private ogUsername As String
    Private ogPassword As String


    Friend Sub InitDialog(ByVal SelectedTab As Integer)

    End Sub

    Private Sub txtUserName_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtUserName.GotFocus

    End Sub

    Private Sub txtUserName_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtUserName.LostFocus

    End Sub

    Private Sub txtPassword_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPassword.GotFocus

    End Sub

    Private Sub txtPassword_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPassword.LostFocus

    End Sub

    Private Sub Options_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ogUsername = Project.MyUserName
        ogPassword = Project.MyPassword
        txtUserName.Text = ogUsername
        txtPassword.Text = ogPassword
        ' Visibility is decided before the "demo" default below is applied, so an empty stored
        ' username shows the login label even though the box then reads "demo".
        pnlSystemInfo.Visible = Not (txtUserName.Text = "")
        lblLogin.Visible = Not pnlSystemInfo.Visible
        If ogUsername = "" Then txtUserName.Text = "demo"
        ' These counts come from whatever master lists are currently held, so after a reset they
        ' show 0 until the lists are refilled.
        lblCategories.Text = Project.MyMasterExpenseCategories.Count.ToString
        lblProjects.Text = Project.MyMasterProjects.Count.ToString
        lblClients.Text = Project.MyMasterClients.Count.ToString
    End Sub

    Private Sub Options_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing

    End Sub

    ''' <summary>
    ''' Returns False without writing to Project when validation declines; otherwise the result of
    ''' SaveConfigFile decides whether the dialog closes.
    ''' </summary>
    Private Function SaveConfiguration() As Boolean
        If Not ValidateOptions() Then Return False
        Project.MyUserName = txtUserName.Text
        Project.MyPassword = txtPassword.Text
        Return Project.SaveConfigFile()
    End Function

    Private Function ValidateOptions() As Boolean
        Dim bValidationResult As Boolean = True
        Dim bUserChanged As Boolean = Not (txtUserName.Text = ogUsername)
        Dim bPassChanged As Boolean = Not (ogPassword = txtPassword.Text)
        ' Unchanged credentials skip both prompts and the reset, so master data and the cache file
        ' are kept.
        If Not (bUserChanged Or bPassChanged) Then Return True
        'Reset username and password
        If txtUserName.Text & txtPassword.Text = vbNullString Then
            If MsgBox("You have not entered a valid ExpenseReportWizard username and password. This action will reset all settings; however, any unsubmitted items will be retained. Would you like to reset all settings?", MsgBoxStyle.YesNo Or MsgBoxStyle.Exclamation, "ExpenseReportWizard") <> MsgBoxResult.Yes Then Return False
        ElseIf txtUserName.Text = vbNullString And Not txtPassword.Text = vbNullString Then
            If MsgBox("A valid ExpenseReportWizard username is required in order to use this software. Please reenter your username. If you don't have a ExpenseReportWizard username, visit vendor.example and register to create a new account. Select OK to continue, or cancel to enter a username.", MsgBoxStyle.OKCancel Or MsgBoxStyle.Exclamation, "ExpenseReportWizard") = MsgBoxResult.Cancel Then Return False
        End If

        ' Every changed-credential path that gets this far discards employee, company and all
        ' master lists before the new credentials are written.
        If bValidationResult Then
            Project.MyMasterEmployee = New EmployeeInfo
            Project.MyMasterAttendees = New ArrayList
            Project.MyMasterClients = New ArrayList
            Project.MyMasterCompany = New CompanyInfo
            Project.MyMasterCurrencyTypes = New ArrayList
            Project.MyMasterExpenseCategories = New ArrayList
            Project.MyMasterExpenseItems = New ArrayList
            Project.MyMasterLocations = New ArrayList
            Project.MyMasterPaymentMethods = New ArrayList
            Project.MyMasterProjects = New ArrayList
            Dim sCachePath As String = Project.GetAppPath() & "\" & "ExpenseReportWizardSettings.xml"
            If System.IO.File.Exists(sCachePath) Then System.IO.File.Delete(sCachePath)
        End If
        Return True
    End Function

    Private Sub MenuItem_OK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem_OK.Click
        ' On failure the dialog stays open so the user can correct the fields.
        If SaveConfiguration() Then
            DialogResult = DialogResult.OK
            Close()
        End If
    End Sub

    ''' <summary>
    ''' Project is left untouched because only SaveConfiguration writes back.
    ''' </summary>
    Private Sub MenuItem_Cancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem_Cancel.Click
        DialogResult = DialogResult.Cancel
        Close()
    End Sub

    Private Sub pnlSystemInfo_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles pnlSystemInfo.GotFocus

    End Sub

    Private Sub lblLogin_ParentChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblLogin.ParentChanged

    End Sub
End Class
