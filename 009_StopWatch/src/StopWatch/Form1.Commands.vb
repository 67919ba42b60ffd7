' Drives a form that switches between a stopwatch, a clock and alarm settings, handling startup,
' hardware keys and menu commands. Load sets the timer intervals, calls ReadFile, derives frac
' from decimals and picks the starting mode. The string LastClick ("reset", "start", "lap",
' "stop", or a digit key "7", "8", "9") acts as the stopwatch state: the key handler reads it to
' pick which menu handler to call, and those handlers set it again and swap in the matching main
' menu. The fields mode and lastmode hold the current and previous screen, so ShowMainForm can
' return there when the colours panel closes.
Imports Forms = System.Windows.Forms
Imports System.IO
Imports Microsoft.Win32
Imports OpenNETCF.Notification

Namespace Stopwatch
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Sets the starting state: LastClick "reset" means the first Left or F8 press starts the
    ''' stopwatch.
    ''' </summary>
    Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        cAction = "s"
        LastClick = "reset"
        clicked = False

        Label9.Visible = True

        alarm = ""
        ' All timers are stopped before their intervals are assigned, so none ticks at a stale
        ' rate during setup.
        StopAllTimers()
        TimerIsRunning = False
        Timer1.Interval = 1 'stopwatch
        Timer2.Interval = 570000 'alarm
        Timer4.Interval = 500 'blink ":"
        Timer5.Interval = 1000 'countdown
        Timer6.Interval = 500 'clock
        Timer7.Interval = 60000 'touch screen lock checking ONCE only
        Timer8.Interval = 1000 'unlock info display
        Timer9.Interval = 1000
        Timer10.Interval = 333 'check touch screen (bug)
        Timer11.Interval = 600000 'check battery
        Timer3.Interval = 60000 'startup 60 sec popup
        Frequency = 1000 'metronome
        PlayLoop = False

        ' ReadFile runs before the colour, mode, path, decimals and option checks below, so those
        ' checks see any fields it sets.
        ReadFile()
        dForeColour()
        fBackColour()

        ' In clock mode only Timer6 is started and the clock menu is shown; any other mode value
        ' falls to the stopwatch path, which resets and then selects stopwatch through the same
        ' handlers the menu uses.
        If mode = "clock" Then
            lastmode = "clock"
            MenuItem12.Checked = True
            Label9.ForeColor = Color.Cyan
            Me.Menu = Nothing
            Me.Menu = MainMenu5
            LastClick = "reset"

            lblTIMER1.Visible = True
            lblFRAC1.Visible = False
            Timer6.Enabled = True
            Me.Text = "Clock"
        Else
            lastmode = "stopwatch"
            MenuItem6_Click(Me, e)
            MenuItem11_Click(Me, e)
            Me.Text = "Stopwatch"
        End If

        ' An empty path falls back to the default sound file name.
        If path = "" Then path = "snd01.wav"

        'DETERMINE DECIMAL COUNT
        If decimals = 0 Then
            frac = 1000000
        ElseIf decimals = 1 Then
            frac = 100000
        ElseIf decimals = 2 Then
            frac = 10000
        ElseIf decimals = 3 Then
            frac = 1000
        ElseIf decimals = 4 Then
            frac = 100
        ElseIf decimals = 5 Then
            frac = 10
        ElseIf decimals = 6 Then
            frac = 1
        End If

        DetermineFontsize()

        If LightOn = True Then light.Activate()

        'SecondTimer
        If SecondTimer = True Then
            If mode = "clock" Then
                StartClock()
            ElseIf mode = "stopwatch" Then
                StartStopwatch()
            End If
        Else
            lblTIMER2.Visible = False
        End If

        'Suspend touchscreen at startup
        If AllowSuspend = True Then
            keepopen = False
        ElseIf AllowSuspend = False Then
            keepopen = True
        End If

        'Powerlog 
        If PowerLog = True Then
            Timer11.Enabled = True
        End If

        Refresh()

        ' Arms the one-minute startup message handled by Timer3_Tick.
        Timer3.Enabled = True
    End Sub
    ''' <summary>
    ''' Disables the timer before showing the modal box, so no further tick fires while the box is
    ''' open. Re-arming it afterwards repeats the message once a minute after each dismissal.
    ''' </summary>
    Private Sub Timer3_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer3.Tick
        Timer3.Enabled = False
        Dim strHandango As Object = "www.handango.com"
        Dim strPocketGear As Object = "www.PocketGear.com"
        Dim strSmartPhone As Object = "www.smartphone.net"
        MsgBox("This is the trial version of" & ChrW(13) & ChrW(10) & "aStopwatch 1.0" & ChrW(13) & ChrW(10) & "Get the full version at:" & ChrW(13) & ChrW(10) & strPocketGear, MsgBoxStyle.Information + MsgBoxStyle.OkOnly, "Stopwatch")
        ' The closed box leaves the keyboard with no window: give it back to the form.
        Focus()
        Timer3.Interval = 60000 ' 1 min
        Timer3.Enabled = True
    End Sub

    ''' <summary>
    ''' Left and F8 share one action, and Right and F9 share another; digit keys are shortcuts to
    ''' modes and decimal settings, and Down, D4 and D6 are ignored.
    ''' </summary>
    Private Sub Form1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Select Case e.KeyCode
            Case Forms.Keys.Enter
                ' Enter silences any playing sound, shows the main menu and rebuilds the menu
                ' check marks from the current state.
                StopSound()
                Me.Menu = Nothing
                Me.Menu = MainMenu5
                UncheckMenuItems()
                DetermineMenuCheck()
                Refresh()
            Case Forms.Keys.Left
                ' From any idle state (reset, stopped, or after a digit-key action) this starts
                ' the stopwatch; while running or in lap, it toggles lap through MenuItem3_Click.
                If LastClick = "reset" Or LastClick = "stop" Or LastClick = "7" Or LastClick = "8" Or LastClick = "9" Then
                    PrepareMoreMenu()
                    lblTIMER1.Visible = True
                    lblFRAC1.Visible = True
                    MenuItem1_Click(Me, e)
                    Timer1.Enabled = True
                ElseIf LastClick = "start" Or LastClick = "lap" Then
                    MenuItem3_Click(Me, e)
                End If
            Case Forms.Keys.Up 'stopwatch decimals +
                ' Steps decimals from 0 to 6 and wraps to 0, so Up at 6 gives 7, which becomes 0
                ' with a 500 ms tick. The interval is 10 for one or two decimals and 1 for three
                ' or more.
                If fDecimalSwitch = True Then
                    decimals = decimals + 1
                    If decimals > 6 Then
                        decimals = 0
                        Timer1.Interval = 500
                    ElseIf decimals = 1 Then
                        Timer1.Interval = 10
                    ElseIf decimals = 2 Then
                        Timer1.Interval = 10
                    ElseIf decimals = 3 Then
                        Timer1.Interval = 1
                    ElseIf decimals = 4 Then
                        Timer1.Interval = 1
                    ElseIf decimals = 5 Then
                        Timer1.Interval = 1
                    ElseIf decimals = 6 Then
                        Timer1.Interval = 1
                    End If
                    ' The extra menu is prepared only while stopped, so a running stopwatch keeps
                    ' its menu.
                    If TimerIsRunning = False Then PrepareMoreMenu()
                    mode = "stopwatch"
                    Text = "Stopwatch"
                    UpdateDecimals()
                End If
            Case Forms.Keys.Right
                ' While started, in lap or reset, this stops through MenuItem2_Click; once
                ' stopped, a second press resets through MenuItem6_Click.
                If LastClick = "start" Or LastClick = "lap" Or LastClick = "reset" Then
                    MenuItem2_Click(Me, e)
                ElseIf LastClick = "stop" Then
                    MenuItem6_Click(Me, e)
                End If
            Case Forms.Keys.Down
            Case Forms.Keys.F3 'Exit
                ' Settings are written before the light is released and the application exits, so
                ' they are saved on the F3 path.
                WriteFile()
                If LightOn = True Then
                    light.Release()
                    light = Nothing
                End If
                keepopen = False
                Forms.Application.Exit()

            Case Forms.Keys.F8
                If LastClick = "reset" Or LastClick = "stop" Or LastClick = "7" Or LastClick = "8" Or LastClick = "9" Then
                    PrepareMoreMenu()
                    lblTIMER1.Visible = True
                    lblFRAC1.Visible = True
                    MenuItem1_Click(Me, e)
                    Timer1.Enabled = True
                ElseIf LastClick = "start" Or LastClick = "lap" Then
                    MenuItem3_Click(Me, e)
                End If

            Case Forms.Keys.F9
                If LastClick = "start" Or LastClick = "lap" Or LastClick = "reset" Then
                    MenuItem2_Click(Me, e)
                ElseIf LastClick = "stop" Then
                    MenuItem6_Click(Me, e)
                End If

            Case Forms.Keys.D0
                StartStopwatch()
                Refresh()

            ' D1 to D3 set decimals directly, with the same tick intervals that Up uses for those
            ' counts.
            Case Forms.Keys.D1
                Timer1.Interval = 10
                decimals = 1
                If TimerIsRunning = False Then PrepareMoreMenu()
                mode = "stopwatch"
                Text = "Stopwatch"
                UpdateDecimals()

            Case Forms.Keys.D2
                Timer1.Interval = 10
                decimals = 2
                If TimerIsRunning = False Then PrepareMoreMenu()
                mode = "stopwatch"
                Text = "Stopwatch"
                UpdateDecimals()
            Case Forms.Keys.D3
                Timer1.Interval = 1
                decimals = 3
                If TimerIsRunning = False Then PrepareMoreMenu()
                mode = "stopwatch"
                Text = "Stopwatch"
                UpdateDecimals()
            Case Forms.Keys.D4
            Case Forms.Keys.D6
            Case Forms.Keys.D5
                StartClock()
                Refresh()
            Case Forms.Keys.D7
                ' Recording "7", "8" or "9" in LastClick lets a later Left or F8 start the
                ' stopwatch from here.
                LastClick = "7"
                StartTimer5()
            Case Forms.Keys.D8
                LastClick = "8"
                TextBox1.Text = alarm
                TextBox2.Text = path
                MenuItem19_Click(Me, e)
            Case Forms.Keys.D9
                LastClick = "9"
                ' An empty countdown defaults to "0001" and is shown in TextBox3 before StopTimer5
                ' runs.
                If countdown = "" Then
                    countdown = "0001"
                    TextBox3.Text = countdown
                End If
                StopTimer5(Me, e)
        End Select
    End Sub

    ''' <summary>
    ''' Starts timing, whether from the start menu item or from a key, and switches to the menu for
    ''' the running state.
    ''' </summary>
    Private Sub MenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem1.Click, MenuItem5.Click
        TimerIsRunning = True
        mode = "stopwatch"
        Text = "Stopwatch"
        Label9.ForeColor = Color.Blue
        swatch.Start("")
        Timer1.Enabled = True

        ' With the second-timer option on, its label is shown and Timer4, which blinks the colon,
        ' runs alongside.
        If SecondTimer = True Then
            lblTIMER2.Visible = True
            Timer4.Enabled = True
        End If

        LastClick = "start"
        Me.Menu = Nothing
        Me.Menu = MainMenu2
    End Sub

    ''' <summary>
    ''' Stops timing. aTimer is called first only when leaving the lap state, before LastClick is
    ''' overwritten.
    ''' </summary>
    Private Sub MenuItem2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem2.Click, MenuItem4.Click
        If LastClick = "lap" Then
            aTimer()
        End If
        LastClick = "stop"
        StopAllTimers()
        TimerIsRunning = False

        ' Timer4 is re-enabled after StopAllTimers, so the colon keeps blinking while stopped.
        If SecondTimer = True Then
            Timer4.Enabled = True
        End If

        lblTIMER1.Visible = True
        lblFRAC1.Visible = True
        Me.Menu = Nothing
        Me.Menu = MainMenu3
    End Sub

    ''' <summary>
    ''' Toggles lap: while running, all timers stop and Timer10 runs in their place; otherwise only
    ''' Timer1 restarts, without calling swatch.Start, and Timer10 stops.
    ''' </summary>
    Private Sub MenuItem3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem3.Click
        LastClick = "lap"

        If TimerIsRunning = True Then
            StopAllTimers()
            TimerIsRunning = False

            Timer10.Enabled = True

            If SecondTimer = True Then
                Timer4.Enabled = True
            End If

        Else
            TimerIsRunning = True
            Timer1.Enabled = True

            Timer10.Enabled = False

            lblTIMER1.Visible = True
            lblFRAC1.Visible = True
        End If

    End Sub

    ''' <summary>
    ''' Resets the stopwatch: swatch.Done is called, the display is redrawn for the current
    ''' decimals, and the reset menu returns.
    ''' </summary>
    Private Sub MenuItem6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem6.Click
        LastClick = "reset"
        swatch.Done()
        UpdateDecimals()
        Me.Menu = Nothing
        Me.Menu = MainMenu1
    End Sub

    ''' <summary>
    ''' Opens the colours panel. The current colours and font size are saved into doForeColor,
    ''' foBackColor and OldFontSize, so cancelling can restore them.
    ''' </summary>
    Private Sub MenuItem18_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem18.Click
        lblTIMER1.Visible = False
        lblFRAC1.Visible = False

        Me.Menu = Nothing
        Me.Menu = MainMenu4

        Label1.Enabled = True
        Label1.Visible = True
        Panel1.Enabled = True
        Panel1.Visible = True
        Panel2.Enabled = True
        Panel2.Visible = True
        Panel3.Enabled = True
        Panel3.Visible = True
        Panel5.Enabled = True
        Panel5.Visible = True
        Panel5.BackColor = Color.Yellow
        CheckBox1.Enabled = True
        CheckBox1.Visible = True
        CheckBox2.Enabled = True
        CheckBox2.Visible = True
        ComboBox1.Enabled = True
        ComboBox1.Visible = True
        CheckBox4.Enabled = True
        CheckBox5.Enabled = True
        CheckBox6.Enabled = True

        Panel1.BringToFront()

        ' Only sizes 20, 22 and 24 map to a check box; any other size leaves all three unchecked.
        If FontSize = 20 Then
            CheckBox4.Checked = True
        ElseIf FontSize = 22 Then
            CheckBox5.Checked = True
        ElseIf FontSize = 24 Then
            CheckBox6.Checked = True
        End If

        Text = "Colours"
        ' The list is cleared before it is filled, so reopening the panel does not duplicate
        ' entries.
        ComboBox1.Items.Clear()
        FillComboBox()

        dForeColour()
        fBackColour()

        doForeColor = dForeColor
        foBackColor = fBackColor
        OldFontSize = FontSize

        CheckBox1.Focus()
        Refresh()

    End Sub
    ''' <summary>
    ''' Applies the chosen colours: Panel3's colour becomes the text colour of all three time labels
    ''' and Panel2's colour becomes the form background, then the font size is recomputed.
    ''' </summary>
    Private Sub MenuItem7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem7.Click
        lblTIMER1.ForeColor = Panel3.BackColor
        lblFRAC1.ForeColor = Panel3.BackColor
        lblTIMER2.ForeColor = Panel3.BackColor

        BackColor = Panel2.BackColor

        DetermineFontsize()

        ShowMainForm()

    End Sub

    ''' <summary>
    ''' Cancels the colours panel by restoring the values saved when it opened and reapplying them.
    ''' </summary>
    Private Sub MenuItem8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem8.Click
        dForeColor = doForeColor
        dForeColour()

        fBackColor = foBackColor
        fBackColour()

        FontSize = OldFontSize

        ShowMainForm()

    End Sub

    ''' <summary>
    ''' Hides and disables the settings controls and returns to the screen named by lastmode. Alarm
    ''' and metronome map back to clock; any other value keeps the current mode and only retitles
    ''' the form.
    ''' </summary>
    Private Sub ShowMainForm()
        Panel1.Visible = False
        Label1.Enabled = False
        Panel1.Enabled = False
        Panel2.Enabled = False
        Panel3.Enabled = False
        Panel5.Enabled = False
        CheckBox1.Enabled = False
        CheckBox2.Enabled = False
        ComboBox1.Enabled = False
        CheckBox4.Enabled = False
        CheckBox5.Enabled = False
        CheckBox6.Enabled = False

        PrepareMoreMenu()

        If lastmode = "stopwatch" Then
            mode = "stopwatch"
            MenuItem11.Checked = True
            Label9.ForeColor = Color.Blue

            UpdateDecimals()
            lblTIMER1.Visible = True
            lblFRAC1.Visible = True
            Refresh()
        ElseIf lastmode = "clock" Or lastmode = "alarm" Or lastmode = "metronome" Then
            lastmode = "clock"
            mode = "clock"
            MenuItem12.Checked = True
            Label9.ForeColor = Color.Cyan

            lblTIMER1.Visible = True
            Refresh()
            Timer6.Enabled = True
        End If
        Text = PCase(mode)

        Menu = Nothing
        Me.Menu = MainMenu5
        Focus()
        Refresh()
    End Sub
    ''' <summary>
    ''' Switches to the stopwatch screen, saving the mode being left in lastmode.
    ''' </summary>
    Private Sub MenuItem11_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem11.Click
        lastmode = mode
        mode = "stopwatch"
        PrepareMoreMenu()

        MenuItem11.Checked = True
        Label9.ForeColor = Color.Blue

        If SecondTimer = True Then
            lblTIMER2.Visible = True
            Timer4.Enabled = True
        End If

        UpdateDecimals()
        Menu = Nothing
        Me.Menu = MainMenu1 'MenuStopwatch
        Me.Text = "Stopwatch"
    End Sub
    ''' <summary>
    ''' Switches to the clock screen. Timer6 drives the clock display, and TimerIsRunning is
    ''' cleared.
    ''' </summary>
    Private Sub MenuItem12_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem12.Click
        lastmode = mode
        mode = "clock"
        PrepareMoreMenu()

        MenuItem12.Checked = True
        Label9.ForeColor = Color.Cyan

        QuickFontCheck()
        lblTIMER1.Visible = True

        Refresh()
        Timer6.Enabled = True
        TimerIsRunning = False
        Me.Text = "Clock"
    End Sub
    ''' <summary>
    ''' Opens the alarm settings panel: it lists storage card subfolders in ComboBox2 and playable
    ''' files from the application folder in ComboBox3, then loads the current alarm and sound path
    ''' for editing.
    ''' </summary>
    Private Sub MenuItem13_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem13.Click

        Dim ThisSubFolder As String
        Dim parentfolder As String
        Dim subfolder As String
        Dim ft As String
        Dim Entries As String()

        lastmode = mode
        mode = "alarm"
        PrepareMoreMenu()

        Menu = Nothing
        Me.Menu = MainMenu6

        'ADD SUBFOLDERS
        ComboBox2.Items.Clear()
        ' ".\" is always the first folder entry; when the storage card folder is missing, it is
        ' the only entry.
        If Directory.Exists("\Storage Card\") Then Entries = Directory.GetDirectories("\Storage Card\") Else Entries = New String() {}
        ComboBox2.Items.Add(".\")

        For Each ThisSubFolder In Entries
            'Get the subfolder only, the last \part
            subfolder = Mid(ThisSubFolder, InStrRev(ThisSubFolder, IO.Path.DirectorySeparatorChar) + 1)
            ComboBox2.Items.Add(subfolder)
        Next

        ComboBox3.Enabled = True

        'ADD FILES
        ComboBox3.Items.Clear()
        Entries = Directory.GetFiles(AppDir())
        For Each ft In Entries
            ' A file is listed when its full path contains one of these extensions, in all lower
            ' or all upper case, anywhere in the path, so "a.Mp3" is skipped. Only the file name
            ' after the last separator is added.
            If Not InStr((ft), ".mp3") = 0 Or Not InStr((ft), ".MP3") = 0 Or Not InStr((ft), ".wma") = 0 _
            Or Not InStr((ft), ".WMA") = 0 Or Not InStr((ft), ".wav") = 0 Or Not InStr((ft), ".WAV") = 0 Or Not InStr((ft), ".wmv") = 0 _
            Or Not InStr((ft), ".WMV") = 0 Or Not InStr((ft), ".asx") = 0 Or Not InStr((ft), ".ASX") = 0 Then
                parentfolder = Mid(ft, InStrRev(ft, IO.Path.DirectorySeparatorChar) + 1)
                ComboBox3.Items.Add(parentfolder)
            End If
        Next

        ComboBox2.Enabled = True
        ComboBox3.Enabled = True

        TextBox1.Enabled = True
        TextBox2.Enabled = True
        ComboBox2.Enabled = True
        ComboBox3.Enabled = True
        ComboBox4.Enabled = True
        CheckBox3.Enabled = True

        TextBox1.Visible = True
        TextBox2.Visible = True
        ComboBox2.Visible = True
        ComboBox3.Visible = True
        ComboBox4.Visible = True
        CheckBox3.Visible = True

        Panel4.Visible = True
        Panel4.BringToFront()

        TextBox1.Text = alarm
        TextBox2.Text = path

        ' The alarm box takes numbers and the sound path box takes text.
        SetInputMode(TextBox1, InputMode.Numbers)
        SetInputMode(TextBox2, InputMode.Text)

        Panel4.BackColor = Color.White
        Panel5.BackColor = Color.Yellow

        TextBox1.BackColor = Color.Yellow
        TextBox2.BackColor = Color.White
        ComboBox2.BackColor = Color.Yellow
        ComboBox3.BackColor = Color.Yellow
        ComboBox4.BackColor = Color.Yellow
        CheckBox3.BackColor = Color.White

        Text = "Alarm"

        TextBox1.Focus()

        Refresh()

    End Sub
End Class
End Namespace
