Imports System.Diagnostics
Imports System.IO
Imports System.Net
Imports System.Reflection
Imports Xunit

' Answers the program's modal dialogs (message boxes, Options, About) in order, from a timer that
' runs inside their modal loops. Each step gets the open modal form.
Friend Class Dialogs
    Private ReadOnly Steps As New Queue(Of Action(Of Form))
    Private WithEvents Ticker As New Timer With {.Interval = 100}
    Public Shown As Integer

    Public Sub New(ByVal ParamArray answers() As Action(Of Form))
        For Each a As Action(Of Form) In answers
            Steps.Enqueue(a)
        Next
        Ticker.Start()
    End Sub

    Public Shared Function Answer(ByVal result As DialogResult) As Action(Of Form)
        Return Sub(f) f.DialogResult = result
    End Function

    Private Sub Ticker_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Ticker.Tick
        Dim modal As Form = Nothing
        For Each f As Form In Application.OpenForms
            If f.Modal Then modal = f
        Next
        If modal Is Nothing OrElse Steps.Count = 0 Then Return
        Ticker.Stop()
        Shown += 1
        Steps.Dequeue()(modal)
        If Steps.Count > 0 Then Ticker.Start()
    End Sub
End Class

' The web-service stand-in, started on a free loopback port and used as the program's proxy.
Public Class ServiceFixture
    Implements IDisposable
    Public ReadOnly Store As String = Path.Combine(Path.GetTempPath(), "expense-store-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly Server As Process

    Public Sub New()
        Dim script As String = Path.Combine(Project.GetAppPath(), "..", "..", "stubs", "ExpenseService", "expense_service.py")
        Server = Process.Start(New ProcessStartInfo("python3", String.Format("""{0}"" 0 ""{1}""", script, Store)) With {.UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True})
        Server.BeginErrorReadLine()
        Dim port As String = Text.RegularExpressions.Regex.Match(Server.StandardOutput.ReadLine(), "127\.0\.0\.1:(\d+)").Groups(1).Value
        WebRequest.DefaultWebProxy = New WebProxy("http://127.0.0.1:" & port)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Server.Kill()
        If Directory.Exists(Store) Then Directory.Delete(Store, True)
    End Sub
End Class

Friend Module Support
    Public Function AppFile(ByVal name As String) As String
        Return Path.Combine(Project.GetAppPath(), name)
    End Function

    ' A first start: no program config, settings or items on disk.
    Public Sub Reset()
        For Each f As String In Directory.GetFiles(Project.GetAppPath())
            If f.EndsWith(".data") OrElse f.EndsWith("Settings.xml") OrElse f.EndsWith("Expen.config") Then File.Delete(f)
        Next
        Project.MyUserName = "" : Project.MyPassword = ""
        Project.MyMasterExpenseItems = New ArrayList
    End Sub

    ' Signs in as the given user through Project.GetSettings and the program config, as Options does.
    Public Sub SignIn(ByVal user As String, ByVal password As String)
        Reset()
        Project.MyUserName = user : Project.MyPassword = password
        Assert.True(Project.GetSettings(AppFile(Project.MySystemSettingsFileName), 0))
        Project.SaveConfigFile()
    End Sub

    Public Function Start() As Main
        Dim m As New Main
        m.Show()
        Application.DoEvents()
        Return m
    End Function

    ' Raises a private handler of the form (list activation has no public trigger).
    Public Sub Raise(ByVal target As Form, ByVal handler As String)
        target.GetType().GetMethod(handler, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(target, New Object() {target, EventArgs.Empty})
        Application.DoEvents()
    End Sub

    ' Taps a category of the New Expense list.
    Public Sub NewItem(ByVal m As Main, ByVal category As String)
        Dim item As ListViewItem = m.lvNewExpense.Items.Cast(Of ListViewItem).First(Function(i) i.Text = category)
        item.Focused = True
        Raise(m, "lvNewExpense_ItemActivate")
    End Sub

    ' Ordinary item: receipt, amount, payment, description, reason, then Next, Next, Done.
    Public Sub EnterItem(ByVal m As Main, ByVal category As String, ByVal amount As String)
        NewItem(m, category)
        m.chkReceipt.CheckState = CheckState.Checked
        m.MenuItem_Variable.PerformClick()
        m.txtAmount.Text = amount
        m.cboPaymentMethod.SelectedValue = 1
        m.MenuItem_Variable.PerformClick()
        m.txtDescription.Text = "Lunch"
        m.txtBusinessReason.Text = "Client meeting"
        m.MenuItem_Variable.PerformClick()
    End Sub
End Module
