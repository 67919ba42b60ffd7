Imports System.Drawing
Imports System.IO
Imports System.Reflection
Imports System.Threading
Imports System.Windows.Forms
Imports Xunit

' aStopwatch's jobs through Form1's own handlers, as its menus and keys join them, then the rules
' they rest on. Each test starts from a first run (no settings.ini).
Public Class Form1Tests
    Implements IDisposable

    ' Code 0 is no control code: the call fails and leaves error 50, a mark to see later calls by.
    Private Declare Function KernelIoControl Lib "coredll.dll" (ByVal code As Integer, ByVal inBuf As IntPtr, ByVal inSize As Integer, ByVal outBuf As IntPtr, ByVal outSize As Integer, ByVal returned As IntPtr) As Integer

    ''' <summary>
    ''' Folder of the assembly that holds Form1. FirstRunWritesPlainFlags reads settings.ini from
    ''' here.
    ''' </summary>
    Private Shared ReadOnly Dir As String = Path.GetDirectoryName(GetType(Form1).Assembly.Location)
    ''' <summary>
    ''' Every Form1 created through Start, kept so that Dispose can stop and free each one even when
    ''' a test fails.
    ''' </summary>
    Private ReadOnly forms As New List(Of Form1)

    Public Sub New()
        ' Runs before each test, since xUnit builds an instance per test. Deleting a missing file
        ' does nothing.
        File.Delete(Path.Combine(Dir, "settings.ini"))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each f In forms
            ' Timers are stopped before Dispose so that no tick runs on a disposed form. Timer3
            ' and Timer11 are also switched off directly.
            Run(f, "StopAllTimers")
            f.Timer3.Enabled = False
            f.Timer11.Enabled = False
            f.Dispose()
        Next
    End Sub

    Private Function Start() As Form1
        Dim f As New Form1()
        forms.Add(f)
        f.Show()
        Return f
    End Function

    ''' <summary>
    ''' Finds a public or non-public instance method by name and calls it with the given arguments
    ''' in order. A Sub returns Nothing.
    ''' </summary>
    Private Shared Function Run(ByVal f As Form1, ByVal name As String, ByVal ParamArray args() As Object) As Object
        Return GetType(Form1).GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance).Invoke(f, args)
    End Function

    Private Shared Sub Press(ByVal f As Form1, ByVal k As Keys)
        ' Calls the form's KeyDown handler directly, with the form as sender.
        Run(f, "Form1_KeyDown", f, New KeyEventArgs(k))
    End Sub

    Private Shared Sub Click(ByVal c As Control)
        ' OnClick is protected, so it is reached through reflection. It raises Click on controls
        ' such as check boxes that have no PerformClick.
        GetType(Control).GetMethod("OnClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(c, {EventArgs.Empty})
    End Sub

    Private Shared Sub MarkLastError()
        ' Called just before the code under test. If GetLastError still reads 50 afterwards, that
        ' code left the last error untouched.
        KernelIoControl(0, IntPtr.Zero, 0, IntPtr.Zero, 0, IntPtr.Zero)
    End Sub

    ' Rings the alarm as Timer7 does in the minute it is set to.
    Private Shared Sub RingNow(ByVal f As Form1, ByVal file As String)
        ' After second 57, the method waits 3 s so that setting the alarm and running ClockTimer
        ' and AlarmTimer all fall within one minute.
        If Now.Second > 57 Then Thread.Sleep(3000)
        f.TextBox1.Text = Now.ToString("HHmm")
        f.TextBox2.Text = file
        f.MenuItem19.PerformClick()
        Run(f, "ClockTimer")
        ' The mark is set after ClockTimer, so the error read afterwards reflects AlarmTimer
        ' alone.
        MarkLastError()
        Run(f, "AlarmTimer")
    End Sub

    <Fact>
    Public Sub StartLapStopReset()
        Dim f = Start()
        ' Starting swaps in MainMenu2, and Stop then swaps in MainMenu3. Reset brings back
        ' MainMenu1.
        f.MenuItem1.PerformClick()
        Assert.Same(f.MainMenu2, f.Menu)
        Thread.Sleep(1100)
        ' After 1.1 s, one tick must show a whole second.
        Run(f, "Timer1_Tick", f, EventArgs.Empty)
        Assert.Equal("00:00:01", f.lblTIMER1.Text)
        ' F8 disables Timer1 and enables Timer10.
        Press(f, Keys.F8)
        Assert.False(f.Timer1.Enabled)
        Assert.True(f.Timer10.Enabled)
        Press(f, Keys.F9)
        Assert.Equal("stop", f.LastClick)
        Assert.Same(f.MainMenu3, f.Menu)
        f.MenuItem6.PerformClick()
        Assert.Equal("00:00:00", f.lblTIMER1.Text)
        Assert.Same(f.MainMenu1, f.Menu)
    End Sub

    <Fact>
    Public Sub ElapsedTimeShowsSecondsAndChosenDecimals()
        Dim f = Start()
        ' D3 selects three decimals, so the fraction reads "000". Left then starts timing.
        Press(f, Keys.D3)
        Assert.Equal("000", f.lblFRAC1.Text)
        Press(f, Keys.Left)
        Thread.Sleep(1200)
        Run(f, "aTimer")
        Assert.Equal("00:00:01", f.lblTIMER1.Text)
        ' After 1.2 s the fraction is about 200; 150 is the lowest value accepted.
        Assert.InRange(CInt(f.lblFRAC1.Text), 150, 999)
        ' Ticks until the fractional part is below 0.1. For example, 2.05 s must read "050",
        ' padded to three digits.
        Do ' on to a fraction under 0.1 s: it keeps its leading zero
            Run(f, "aTimer")
        Loop Until f.Ssec - Int(f.Ssec) < 0.1
        Assert.Matches("^0\d\d$", f.lblFRAC1.Text)
        ' With one decimal, the fraction is a single digit from 0 to 9.
        Press(f, Keys.D1)
        Run(f, "aTimer")
        Assert.InRange(CInt(f.lblFRAC1.Text), 0, 9)
    End Sub

    <Fact>
    Public Sub DecimalSwitchCyclesOnlyWhenOn()
        Dim f = Start()
        ' With fDecimalSwitch off, Up leaves the default of "1".
        Press(f, Keys.Up)
        Assert.Equal("1", f.decimals)
        f.fDecimalSwitch = True
        f.decimals = 6
        ' With the switch on, Up from 6 wraps to 0. The fraction label is then hidden and Timer1
        ' runs at 500 ms.
        Press(f, Keys.Up)
        Assert.Equal(0, f.decimals)
        Assert.Equal(500, f.Timer1.Interval)
        Assert.False(f.lblFRAC1.Visible)
    End Sub

    <Fact>
    Public Sub ClockShowsTheTime()
        Dim f = Start()
        Press(f, Keys.D5)
        Assert.Equal("Clock", f.Text)
        Assert.True(f.Timer6.Enabled)
        Run(f, "Timer6_Tick", f, EventArgs.Empty)
        ' D5 turns on clock mode. A Timer6 tick writes a time that parses to within 2 s of Now.
        Assert.InRange(Math.Abs((Date.Parse(f.lblTIMER1.Text) - Now).TotalSeconds), 0, 2)
    End Sub

    <Fact>
    Public Sub AlarmSetAndCancel()
        Dim f = Start()
        ' Opening the alarm panel offers snd01.wav as the default sound. MenuItem20 cancels the
        ' panel.
        f.MenuItem13.PerformClick()
        Assert.True(f.Panel4.Visible)
        Assert.Equal("snd01.wav", f.TextBox2.Text)
        Assert.Contains("snd01.wav", f.ComboBox3.Items.Cast(Of String))
        f.MenuItem20.PerformClick()
        Assert.False(f.Panel4.Visible)
        Assert.Equal("Stopwatch", f.Text)
        f.MenuItem13.PerformClick()
        f.TextBox1.Text = "0730"
        ' Setting "0730" closes the panel, enables Timer7, and splits the time into Auur "07" and
        ' Amin "30".
        f.MenuItem19.PerformClick()
        Assert.False(f.Panel4.Visible)
        Assert.True(f.Timer7.Enabled)
        Assert.Equal("07", f.Auur)
        Assert.Equal("30", f.Amin)
        f.path = "ring.mp3"
        f.PlayLoop = True
        f.Auur = "23"
        f.Amin = "58"
        Run(f, "DetermineWave") ' a looping media alarm moves on 5 minutes, past midnight
        ' 23:58 plus 5 minutes gives 00:03, stored as "0003".
        Assert.Equal("0003", f.alarm)
    End Sub

    <Fact>
    Public Sub AlarmTimeCheckRejectsBadTimes()
        Dim f = Start()
        ' Each entry must be refused: hour 24, three digits, and letters. The panel stays open and
        ' Timer7 stays off.
        For Each bad In {"2400", "730", "ab30"}
            f.MenuItem13.PerformClick()
            f.TextBox1.Text = bad
            f.MenuItem19.PerformClick()
            Assert.True(f.Panel4.Visible, bad)
            Assert.False(f.Timer7.Enabled, bad)
        Next
    End Sub

    <Fact>
    Public Sub AlarmRingsTheDefaultSoundAtTheSetMinute()
        Dim f = Start()
        ' Ringing the default sound leaves the mark 50, while the missing none.wav leaves 2. An
        ' alarm set two minutes ahead leaves 50.
        RingNow(f, "snd01.wav")
        Assert.Equal(50, Form1.GetLastError())
        RingNow(f, "none.wav")
        Assert.Equal(2, Form1.GetLastError())
        f.TextBox1.Text = Now.AddMinutes(2).ToString("HHmm")
        f.MenuItem19.PerformClick()
        Run(f, "ClockTimer")
        MarkLastError()
        Run(f, "AlarmTimer")
        Assert.Equal(50, Form1.GetLastError())
    End Sub

    <Fact>
    Public Sub CountdownRunsDownAndStops()
        Dim f = Start()
        f.MenuItem15.PerformClick()
        ' "0001" sets one minute, so the first Timer8 tick shows 00:00:59.
        f.TextBox3.Text = "0001"
        f.CheckBox7.Checked = False
        f.CheckBox8.Checked = True
        f.MenuItem24.PerformClick()
        Assert.True(f.Timer8.Enabled)
        Run(f, "Timer8_Tick", f, EventArgs.Empty)
        Assert.Equal("00:00:59", f.lblTIMER1.Text)
        ' Forcing the minutes and seconds to zero makes the next Timer9 tick stop both countdown
        ' timers.
        f.Cmin = 0
        f.Csec = 0
        Run(f, "Timer9_Tick", f, EventArgs.Empty)
        Assert.False(f.Timer8.Enabled)
        Assert.False(f.Timer9.Enabled)
    End Sub

    <Fact>
    Public Sub MetronomeBeats()
        Dim f = Start()
        ' D7 turns on the metronome. A Timer5 beat must leave the mark 50.
        Press(f, Keys.D7)
        Assert.Equal("Metronome", f.Text)
        Assert.True(f.Timer5.Enabled)
        MarkLastError()
        Run(f, "Timer5_Tick", f, EventArgs.Empty)
        Assert.Equal(50, Form1.GetLastError())
    End Sub

    <Fact>
    Public Sub LayoutSetsFontAndBackgroundOrCancels()
        Dim f = Start()
        f.MenuItem18.PerformClick()
        ' CheckBox1 applies the chosen colour to the text and CheckBox2 to the background.
        ' Checking CheckBox2 clears CheckBox1.
        f.ComboBox1.SelectedItem = "Red"
        Click(f.CheckBox1)
        f.ComboBox1.SelectedItem = "Navy"
        Click(f.CheckBox2)
        Assert.False(f.CheckBox1.Checked)
        ' MenuItem7 applies the choices.
        f.MenuItem7.PerformClick()
        Assert.Equal(Color.Red.ToArgb(), f.lblTIMER1.ForeColor.ToArgb())
        Assert.Equal(Color.Navy.ToArgb(), f.BackColor.ToArgb())
        f.MenuItem18.PerformClick()
        f.ComboBox1.SelectedItem = "Lime"
        Click(f.CheckBox1)
        ' MenuItem8 cancels, so Lime is dropped and the earlier Red stays. The title and the timer
        ' label return to normal.
        f.MenuItem8.PerformClick()
        Assert.Equal(Color.Red.ToArgb(), f.lblTIMER1.ForeColor.ToArgb())
        Assert.Equal("Stopwatch", f.Text)
        Assert.True(f.lblTIMER1.Visible)
    End Sub

    <Fact>
    Public Sub EveryListedColourNameIsKnown()
        Dim f = Start()
        f.MenuItem18.PerformClick()
        ' All 140 listed names must resolve through Color.FromName to the colour shown in Panel3
        ' for the text and Panel2 for the background.
        Assert.Equal(140, f.ComboBox1.Items.Count)
        For Each name As String In f.ComboBox1.Items
            f.dForeColor = name
            f.fBackColor = name
            Run(f, "dForeColour")
            Run(f, "fBackColour")
            Assert.Equal(Color.FromName(name).ToArgb(), f.Panel3.BackColor.ToArgb())
            Assert.Equal(Color.FromName(name).ToArgb(), f.Panel2.BackColor.ToArgb())
        Next
    End Sub

    <Fact>
    Public Sub GeneralSettingsApply()
        Dim f = Start()
        f.MenuItem17.PerformClick()
        Assert.Equal(10, f.ComboBox5.Items.Count)
        ' The five check boxes set the five flags in the order asserted below.
        For Each c In {f.CheckBox9, f.CheckBox10, f.CheckBox11, f.CheckBox12, f.CheckBox13}
            c.Checked = True
        Next
        ' The power-log choice with a 1000 interval starts Timer11 at 1000 ms, shows lblTIMER2 and
        ' hides Panel8.
        f.ComboBox5.SelectedItem = "10 - power log"
        f.TextBox4.Text = "1000"
        f.MenuItem27.PerformClick()
        Assert.Equal({True, True, True, True, True}, {f.AllowSuspend, f.LightOn, f.SecondTimer, f.fDecimalSwitch, f.PowerLog})
        Assert.True(f.Timer11.Enabled)
        Assert.Equal(1000, f.Timer11.Interval)
        Assert.True(f.lblTIMER2.Visible)
        Assert.False(f.Panel8.Visible)
        f.MenuItem17.PerformClick()
        f.ComboBox5.SelectedItem = "1 - stopwatch 1"
        f.TextBox4.Text = ""
        f.MenuItem27.PerformClick() ' an empty interval keeps the old one
        Assert.False(f.Panel8.Visible)
    End Sub

    <Fact>
    Public Sub InfoReadsBatteryAndAcLine()
        Dim supply = Path.Combine(Path.GetTempPath(), "sw-power-" & Guid.NewGuid().ToString("N"))
        ' Builds a folder per supply: an AC folder with type Mains and online 1, and a BAT0 folder
        ' with type Battery and capacity 57. COREDLL_POWER_SUPPLY points Powerstatus at them.
        For Each d In {"AC:Mains:online:1", "BAT0:Battery:capacity:57"}
            Dim p = d.Split(":"c)
            Directory.CreateDirectory(Path.Combine(supply, p(0)))
            File.WriteAllText(Path.Combine(supply, p(0), "type"), p(1) & vbLf)
            File.WriteAllText(Path.Combine(supply, p(0), p(2)), p(3) & vbLf)
        Next
        Environment.SetEnvironmentVariable("COREDLL_POWER_SUPPLY", supply)
        Try
            Dim power As New Powerstatus()
            Assert.Equal("57", power.b1)
            Assert.Equal("1", power.ac)
            ' With only one battery folder present, b2 reads 255.
            Assert.Equal("255", power.b2)
        Finally
            ' Cleared in Finally so that later tests never see the variable.
            Environment.SetEnvironmentVariable("COREDLL_POWER_SUPPLY", Nothing)
            Directory.Delete(supply, True)
        End Try
    End Sub

    <Fact>
    Public Sub HelpNamesAShippedFileAndTheBrowserIsRefused()
        Dim log = Path.GetTempFileName()
        ' COREDLL_PROCESS_LOG gets one line per launch. The text after the first space must be the
        ' path of an existing file.
        Environment.SetEnvironmentVariable("COREDLL_PROCESS_LOG", log)
        Try
            Dim f = Start()
            MarkLastError()
            f.MenuItem23.PerformClick()
            ' Reading 2 instead of the mark shows that the browser launch failed.
            Assert.Equal(2, Form1.GetLastError())
            Assert.True(File.Exists(File.ReadAllLines(log)(0).Split({" "c}, 2)(1)))
        Finally
            Environment.SetEnvironmentVariable("COREDLL_PROCESS_LOG", Nothing)
            File.Delete(log)
        End Try
    End Sub

    <Fact>
    Public Sub ExitSavesSettingsAndNextStartReadsThem()
        Dim f = Start()
        ' D2 chooses two decimals and the alarm is set to 0645. MenuItem9 exits, and the second
        ' start must read both back, showing the fraction as "00".
        Press(f, Keys.D2)
        f.MenuItem13.PerformClick()
        f.TextBox1.Text = "0645"
        f.MenuItem19.PerformClick()
        f.MenuItem9.PerformClick()
        Dim g = Start()
        Assert.Equal("2", g.decimals)
        Assert.Equal("0645", g.alarm)
        Assert.Equal("00", g.lblFRAC1.Text)
    End Sub

    <Fact>
    Public Sub FirstRunWritesPlainFlags()
        Dim f = Start()
        Dim lines = File.ReadAllLines(Path.Combine(Dir, "settings.ini"))
        Assert.Equal(26, lines.Length)
        Assert.Equal({"False", "False", "False", "False", "False"}, {lines(17), lines(19), lines(21), lines(23), lines(25)})
        Assert.Equal("Stopwatch", f.Text)
    End Sub

    <Fact>
    Public Sub PowerLogStartsBatteryLog()
        Dim f = Start()
        Dim log = Path.Combine(Dir, "log", Now.ToString("yyyyMMdd") & ".txt")
        ' Lines already written today are counted so that only new ones are checked.
        Dim before = If(File.Exists(log), File.ReadAllLines(log).Length, 0)
        f.PowerLog = True
        Run(f, "Timer11_Tick", f, EventArgs.Empty)
        ' Polls up to 100 × 200 ms = 20 s, since the log line arrives after the tick returns.
        For i = 1 To 100
            If File.Exists(log) AndAlso File.ReadAllLines(log).Length > before Then Exit For
            Thread.Sleep(200)
        Next
        Assert.True(File.ReadAllLines(log).Length > before)
    End Sub

    <Fact>
    Public Sub WakeUpLaunchesExecAppOnlyWhenSuspendIsNotAllowed()
        Dim f = Start()
        ' With AllowSuspend on, WakeUpForm leaves the mark 50. With it off, it attempts the launch
        ' and leaves 2.
        f.AllowSuspend = True
        MarkLastError()
        Run(f, "WakeUpForm")
        Assert.Equal(50, Form1.GetLastError())
        f.AllowSuspend = False
        Run(f, "WakeUpForm")
        Assert.Equal(2, Form1.GetLastError())
    End Sub

    <Theory>
    <InlineData("Timer3_Tick")>
    <InlineData("MenuItem22_Click")>
    Public Sub KeysReachTheFormAfterTheTrialReminderAndTheInfoBox(ByVal handler As String)
        ' Takes off the quit an earlier test's Exit leaves queued, which would end the box at once.
        Application.DoEvents()
        Dim f = Start()
        ' Closes the first modal box the handler shows. After that, the form must hold focus
        ' again.
        Dim t As New System.Windows.Forms.Timer With {.Interval = 50}
        AddHandler t.Tick, Sub()
                               Dim box = Application.OpenForms.OfType(Of Form)().FirstOrDefault(Function(x) x.Modal)
                               If box IsNot Nothing Then t.Stop() : box.Close()
                           End Sub
        t.Start()
        Run(f, handler, f, EventArgs.Empty)
        t.Dispose()
        Assert.True(f.Focused)
    End Sub
End Class
