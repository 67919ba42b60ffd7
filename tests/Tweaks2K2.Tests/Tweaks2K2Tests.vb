Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports Reg = Microsoft.Win32.Registry
Imports Xunit
Imports Tweaks2K2

' The jobs, driven through Main and the screens as a user would, against a Mono registry: LocalMachine in a
' temp folder (MONO_REGISTRY_PATH), CurrentUser under $HOME/.mono (run with HOME set to a temp folder).
Public Class Tweaks2K2Tests

    Private Const HKCU As String = "HKEY_CURRENT_USER\"
    ''' <summary>
    ''' Prefix for the full key names passed to Reg.SetValue and Reg.GetValue, which take the root
    ''' hive name, a backslash, then the subkey path.
    ''' </summary>
    Private Shared ReadOnly Here As String = AppDomain.CurrentDomain.BaseDirectory

    Shared Sub New()
        ' Runs before the first test of the class is constructed and gives LocalMachine a fresh
        ' folder named with a 32-hex-digit GUID, so values never carry over between runs.
        Environment.SetEnvironmentVariable("MONO_REGISTRY_PATH", Path.Combine(Path.GetTempPath(), "t2k-reg-" & Guid.NewGuid().ToString("N")))
    End Sub

    ''' <summary>
    ''' Opens a screen as a user would: it shows a new Main and clicks MenuItem3 for fSystem or
    ''' MenuItem4 for any other form type. Last picks the newest instance, since Main forms from
    ''' earlier tests stay open, and it throws if no form of type T opened.
    ''' </summary>
    Private Shared Function Open(Of T As Form)() As T
        Dim m As New Main
        m.Show()
        If GetType(T) Is GetType(fSystem) Then m.MenuItem3.PerformClick() Else m.MenuItem4.PerformClick()
        Return Application.OpenForms.OfType(Of T)().Last()
    End Function

    ' A user's tap on a check box: it flips and raises Click.
    Private Shared Sub Tap(ByVal box As CheckBox)
        ' PerformClick exists only on buttons, so the Protected OnClick is found by reflection;
        ' NonPublic Or Instance is what lets GetMethod see it.
        GetType(CheckBox).GetMethod("OnClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(box, New Object() {EventArgs.Empty})
    End Sub

    ' Runs act; the first form it opens (a dialog, a message box) goes to onModal, which must close it.
    Private Shared Sub WhileModal(ByVal act As Action, ByVal onModal As Action(Of Form))
        ' These are the forms open before act runs. The Windows Forms Timer ticks on the UI
        ' thread, so it still fires while act is blocked in ShowDialog or MessageBox.Show, which
        ' pump messages.
        Dim before As New List(Of Form)(Application.OpenForms.OfType(Of Form)()), t As New Timer With {.Interval = 100}
        AddHandler t.Tick, Sub()
                               ' Only a visible form that was not open before act counts, so the
                               ' forms the test already holds are ignored.
                               Dim f As Form = Application.OpenForms.OfType(Of Form)().FirstOrDefault(Function(x) x.Visible And Not before.Contains(x))
                               ' The timer is stopped before onModal runs, so only the first new
                               ' form is handed over and the handler cannot fire again while that
                               ' form closes.
                               If f IsNot Nothing Then t.Stop() : onModal(f)
                           End Sub
        t.Start()
        ' If act opens nothing, it returns at once and the timer is simply stopped; if it opens a
        ' modal form, act returns only after onModal has closed it.
        act()
        t.Stop()
    End Sub

    ''' <summary>
    ''' Returns the title of the first new form act opens, or Nothing if none opens. For example,
    ''' fSystem's MenuItem3 gives "Not available".
    ''' </summary>
    Private Shared Function Caption(ByVal act As Action) As String
        Dim text As String = Nothing
        WhileModal(act, Sub(f)
                            text = f.Text
                            f.Close()
                        End Sub)
        Return text
    End Function

    <Fact>
    Public Sub SystemShowsEachTweakAndAToggleReadsBackAfterDone()
        ' Seeds the values the screen reads when it opens; with them, CheckBox4 must come up
        ' checked.
        Reg.SetValue("HKEY_LOCAL_MACHINE\SYSTEM\GDI\GLYPHCACHE", "limit", 40960)
        Reg.SetValue("HKEY_LOCAL_MACHINE\System\GWE\Menu", "AniType", 0)
        Dim f As fSystem = Open(Of fSystem)()
        Assert.True(f.CheckBox4.Checked)
        Assert.False(f.CheckBox5.Checked)   ' no ringtone script: no delay to remove
        ' Cleared first, so the later assert proves that this tap set the flag.
        General.RegChd = False
        Tap(f.CheckBox3)
        Assert.Equal(1, Reg.GetValue("HKEY_LOCAL_MACHINE\System\GWE\Menu", "AniType", 0))
        Assert.True(General.RegChd)
        ' Closing through MenuItem1 must dispose the screen. Reopening it from the surviving Main
        ' then shows that the toggle is read back from the registry rather than kept in the
        ' control.
        f.MenuItem1.PerformClick()
        Assert.True(f.IsDisposed)
        Application.OpenForms.OfType(Of Main)().Last().MenuItem3.PerformClick()
        Assert.True(Application.OpenForms.OfType(Of fSystem)().Last().CheckBox3.Checked)
        Application.OpenForms.OfType(Of fSystem)().Last().Close()
    End Sub

    <Fact>
    Public Sub RingtoneDelayTickWithNoScriptWritesAnEmptyScript()
        ' With False, DeleteSubKey does not throw when the key is absent, so no ringtone script
        ' exists whatever earlier tests did.
        Reg.CurrentUser.DeleteSubKey("ControlPanel\Sounds\RingTone0", False)
        Dim f As fSystem = Open(Of fSystem)()
        Tap(f.CheckBox5)
        ' An empty Script value is expected; this differs from Nothing, which GetValue returns
        ' when the value is missing.
        Assert.Equal("", Reg.GetValue(HKCU & "ControlPanel\Sounds\RingTone0", "Script", Nothing))
        f.Close()
    End Sub

    <Fact>
    Public Sub FastShutDownPutsBackTheTimeoutsMainSaved()
        Reg.SetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Splash Screen", "CarrierShutdownTimeout", 5000)
        ' Deleting the program's own key means any saved timeout found later was written during
        ' this run.
        Reg.CurrentUser.DeleteSubKey("Software\Tweaks2K2 .NET SP", False)
        Dim f As fSystem = Open(Of fSystem)()
        ' Opening the screen through Main must already have copied the 5000 into the program's
        ' CurrentUser key.
        Assert.Equal(5000, Reg.GetValue(HKCU & "Software\Tweaks2K2 .NET SP", "CarrierShutdownTimeout", 0))
        Tap(f.CheckBox8)
        Assert.Equal(200, Reg.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Splash Screen", "CarrierShutdownTimeout", 0))
        ' The second tap must restore the saved 5000 over the 200 that the first tap wrote.
        Tap(f.CheckBox8)
        Assert.Equal(5000, Reg.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Splash Screen", "CarrierShutdownTimeout", 0))
        f.Close()
    End Sub

    <Fact>
    Public Sub AdjustClockSetsTheDeviceClockFromTheTimeService()
        ' UseShellExecute must be False for RedirectStandardOutput. The first line the script
        ' prints is used below as its port.
        Dim server As Process = Process.Start(New ProcessStartInfo("python3", """" & Path.Combine(Here, "daytime.py") & """ 0") With {.UseShellExecute = False, .RedirectStandardOutput = True})
        Dim log As String = Path.GetTempFileName()
        Try
            ' ReadLine blocks until the server prints its port, so the server is listening before
            ' the screen opens.
            Environment.SetEnvironmentVariable("TWEAKS2K2_TIME_SERVER", "127.0.0.1:" & server.StandardOutput.ReadLine())
            Environment.SetEnvironmentVariable("COREDLL_CLOCK_LOG", log)
            Dim f As fSystem = Open(Of fSystem)()
            Assert.Equal("Adjust Clock", Caption(AddressOf f.MenuItem4.PerformClick))
            f.Close()
            ' The clock value the program set is read back from the log as text in yyyy-MM-dd
            ' HH:mm:ss form.
            Dim asked As Date = Date.ParseExact(File.ReadAllText(log).Trim(), "yyyy-MM-dd HH:mm:ss", Nothing)
            ' Only a two-minute window around the current UTC time is checked, because the exact
            ' second depends on timing.
            Assert.InRange(asked, Date.UtcNow.AddMinutes(-1), Date.UtcNow.AddMinutes(1))
        Finally
            ' This runs even when an assert fails, so no server process or log file is left
            ' behind.
            server.Kill()
            File.Delete(log)
        End Try
    End Sub

    <Fact>
    Public Sub StartMenuEditorMovesAnEntryUpAndSavesTheOrder()
        ' A String array is stored as a multi-string value, and the editor is expected to list
        ' these three entries.
        Reg.SetValue(HKCU & "Software\Microsoft\Shell\StartMenu", "Order", New String() {"Inbox", "Calendar", "Tasks"})
        Reg.SetValue(HKCU & "Software\Microsoft\Shell\StartMRU", "InitialOrder", New String() {"Inbox"})
        Dim f As fSystem = Open(Of fSystem)()
        Assert.True(f.MenuItem5.Enabled)
        WhileModal(AddressOf f.MenuItem5.PerformClick, Sub(s)
                                                           ' Index 2 selects "Tasks". MenuItem3 moves it up one
                                                           ' place and MenuItem1 saves, giving Inbox, Tasks,
                                                           ' Calendar.
                                                           CType(s, StartM).ListBox1.SelectedIndex = 2
                                                           CType(s, StartM).MenuItem3.PerformClick()
                                                           CType(s, StartM).MenuItem1.PerformClick()
                                                       End Sub)
        f.Close()
        Assert.Equal(New String() {"Inbox", "Tasks", "Calendar"}, Reg.GetValue(HKCU & "Software\Microsoft\Shell\StartMenu", "Order", Nothing))
    End Sub

    <Fact>
    Public Sub HomeShortcutsEditorMovesAnEntryDownAndSavesIt()
        Reg.SetValue(HKCU & "Software\Microsoft\Shell\StartMRU", "InitialOrder", New String() {"Inbox", "Calendar"})
        Dim f As fSystem = Open(Of fSystem)()
        WhileModal(AddressOf f.MenuItem7.PerformClick, Sub(s)
                                                           ' With no entry chosen, MenuItem4 and then MenuItem1
                                                           ' must swap the two entries, so Inbox, Calendar
                                                           ' becomes Calendar, Inbox.
                                                           CType(s, MRU).MenuItem4.PerformClick()
                                                           CType(s, MRU).MenuItem1.PerformClick()
                                                       End Sub)
        f.Close()
        Assert.Equal(New String() {"Calendar", "Inbox"}, Reg.GetValue(HKCU & "Software\Microsoft\Shell\StartMRU", "InitialOrder", Nothing))
    End Sub

    <Fact>
    Public Sub HelpSaysTheBrowserIsNotAvailable()
        Dim f As fSystem = Open(Of fSystem)()
        Assert.Equal("Not available", Caption(AddressOf f.MenuItem3.PerformClick))
        f.Close()
    End Sub

    <Fact>
    Public Sub InternetOffersTheCardsAndMovesIETempsAndInboxToOne()
        ' A fake volume root holding "Storage" and "SD Card". The combo must offer "SD Card" and
        ' "Windows" but not "Storage".
        Dim vols As String = Path.Combine(Path.GetTempPath(), "t2k-vol-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Path.Combine(vols, "Storage"))
        Directory.CreateDirectory(Path.Combine(vols, "SD Card"))
        Environment.SetEnvironmentVariable("TWEAKS2K2_VOLUMES", vols)
        ' The cache starts under \Windows, so CheckBox1 must start unchecked.
        Reg.SetValue(HKCU & "Software\Microsoft\Windows\CurrentVersion\Explorer\Shell Folders", "Cache", "\Windows\Profiles\guest\Temporary Internet Files\")
        Dim f As Internet = Open(Of Internet)()
        Assert.Equal(New Object() {"SD Card", "Windows"}, f.ComboBox1.Items.Cast(Of Object)().ToArray())
        Assert.False(f.CheckBox1.Checked)
        ' The card is chosen before the tap, so the move targets "\SD Card\".
        f.ComboBox1.Text = "SD Card"
        Tap(f.CheckBox1)
        Assert.Equal("\SD Card\Temporary Internet Files\", Reg.GetValue(HKCU & "Software\Microsoft\Windows\CurrentVersion\Explorer\Shell Folders", "Cache", ""))
        ' The tap raises a Yes/No box. Its Yes button is found by its text with the & mnemonic
        ' marker removed.
        WhileModal(Sub() Tap(f.CheckBox5), Sub(box) box.Controls.OfType(Of Button).First(Function(b) b.Text.Replace("&", "") = "Yes").PerformClick())
        Assert.Equal("\SD Card\Mail", Reg.GetValue(HKCU & "Software\Microsoft\MAPI", "PropertyPath", ""))
        f.MenuItem1.PerformClick()
        ' Reopening from Main proves the check boxes and combo are rebuilt from the registry
        ' values written above.
        Application.OpenForms.OfType(Of Main)().Last().MenuItem4.PerformClick()
        f = Application.OpenForms.OfType(Of Internet)().Last()
        Assert.True(f.CheckBox1.Checked)
        Assert.Equal("SD Card", f.ComboBox1.Text)
        Assert.True(f.CheckBox5.Checked)
        f.Close()
        ' The fake volumes are removed only if every assert before this line passed.
        Directory.Delete(vols, True)
    End Sub

    <Fact>
    Public Sub ExitTellsOfTheSoftResetAfterAChange()
        ' A shared flag set by an earlier change. When it is True, exiting Main must show the
        ' "Soft reset" box before Main is disposed.
        General.RegChd = True
        Dim m As New Main
        m.Show()
        Assert.Equal("Soft reset", Caption(AddressOf m.MenuItem1.PerformClick))
        Assert.True(m.IsDisposed)
    End Sub

    <Fact>
    Public Sub RegistryReadsAbsentValuesAsZeroOrEmptyAndDeletesThemQuietly()
        ' The wrapper's contract on a missing key: it reads 0 and "", ExisteValor returns False,
        ' deletes raise no error, and SetString creates the missing parent keys.
        Dim r As Tweaks2K2.Registry.RootKey = Tweaks2K2.Registry.RootKey.LocalMachine
        Assert.Equal(0, Tweaks2K2.Registry.GetInt(r, "Software\Absent", "x"))
        Assert.Equal("", Tweaks2K2.Registry.GetString(r, "Software\Absent", "x"))
        Assert.False(Tweaks2K2.Registry.ExisteValor(r, "Software\Absent", "x"))
        Tweaks2K2.Registry.DeleteValue(r, "Software\Absent", "x")
        Tweaks2K2.Registry.DeleteKey(r, "Software\Absent")
        Tweaks2K2.Registry.SetString(r, "Software\Absent\New", "x", "v")
        Assert.Equal("v", Tweaks2K2.Registry.GetString(r, "Software\Absent\New", "x"))
    End Sub

    <Fact>
    Public Sub DriveNameIsThePathsFirstFolder()
        ' The name comes from the first folder of the path, and an empty path yields an empty
        ' name.
        Assert.Equal("SD Card", General.GetDriveName("\SD Card\Temporary Internet Files\"))
        Assert.Equal("", General.GetDriveName(""))
    End Sub

End Class
