' Drives a multi-mode timer form (stopwatch, clock, alarm, metronome and countdown) through helper
' routines that timer handlers and menu handlers call on each tick or mode change. Every Start
' routine first calls PrepareMoreMenu, which stops all timers, hides the labels and unchecks the
' mode menu, and then re-enables only the timers and labels its mode needs, so that order must be
' kept. Time fields such as Smin, ClockUur and Auur are shared form fields that begin as numbers
' and are turned into zero-padded two-digit strings in place, so their type changes during a tick.
' Sounds come either from WAV files played through SndPlaySound or from media files handed to an
' external player process.
Namespace Stopwatch
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    Private Sub aTimer()
        ' ElapsedTime is treated as seconds, fractional part included. Worked example: 3725.4567
        ' gives Suur 1, Smin Int(62.09) - 60 = 2, and Ssec 5.4567, so the label shows "01:02:05".
        Ssec = swatch.ElapsedTime
        Smin = Int(Ssec / 60) - (Int(Ssec / 3600) * 60)
        Suur = Int(Ssec / 3600)
        ' Smin and Suur must still be numbers here, because the padding below turns them into
        ' strings.
        Ssec = Ssec - ((Suur * 3600) + (Smin * 60))
        If Int(Ssec) < 10 Then
            Tsec = "0" & Int(Ssec)
        Else
            Tsec = Int(Ssec)
        End If

        If Smin < 10 Then
            Smin = "0" & Smin
        End If
        If Suur < 10 Then
            Suur = "0" & Suur
        End If
        lblTIMER1.Text = Suur & ":" & Smin & ":" & Tsec
        ' Takes the fraction in microseconds and divides it by frac, which UpdateDecimals sets.
        ' With 0.4567 s and decimals 3, frac is 1000, and 456700 / 1000 gives 456, formatted with
        ' "000". Floating-point rounding can lower the last digit.
        lblFRAC1.Text = Format(Int(Int((Ssec - Int(Ssec)) * 1000000) / frac), New String("0"c, CInt(decimals)))
        Refresh()
    End Sub
    Private Sub ClockTimer()
        ClockUur = Hour(Now())
        ClockMin = Minute(Now())
        ClockSec = Second(Now())
        If ClockSec < 10 Then
            ClockSec = "0" & ClockSec
        End If
        If ClockMin < 10 Then
            ClockMin = "0" & ClockMin
        End If
        If ClockUur < 10 Then
            ClockUur = "0" & ClockUur
        End If
        lblTIMER1.Text = ClockUur & ":" & ClockMin & ":" & ClockSec
        Refresh()
    End Sub
    ''' <summary>
    ''' Same as ClockTimer, but writes to the second label shown in stopwatch mode.
    ''' </summary>
    Private Sub aaClockTimer()
        ClockUur = Hour(Now())
        ClockMin = Minute(Now())
        ClockSec = Second(Now())

        If ClockSec < 10 Then
            ClockSec = "0" & ClockSec
        End If
        If ClockMin < 10 Then
            ClockMin = "0" & ClockMin
        End If
        If ClockUur < 10 Then
            ClockUur = "0" & ClockUur
        End If
        lblTIMER2.Text = ClockUur & ":" & ClockMin & ":" & ClockSec
        Refresh()
    End Sub
    ''' <summary>
    ''' Runs on every tick, so it matches for the whole alarm minute. Auur and Amin are compared
    ''' with the padded strings that ClockTimer produces.
    ''' </summary>
    Private Sub AlarmTimer()
        If Auur = ClockUur And Amin = ClockMin Then
            DetermineWave()
        End If
    End Sub
    Private Sub DetermineWave()
        ' Matches the extension anywhere in the path, and only in all-lower or all-upper case. A
        ' name such as ".Mp3" matches neither branch, and nothing plays.
        If InStr(path, ".mp3") <> 0 Or InStr(path, ".MP3") <> 0 Or InStr(path, ".wma") <> 0 Or InStr(path, ".WMA") <> 0 Or InStr(path, ".wmv") <> 0 Or InStr(path, ".WMV") <> 0 Or InStr(path, ".asx") <> 0 Or InStr(path, ".ASX") <> 0 Then
            PlaySound()
            ' Snooze: moves the alarm 5 minutes ahead. For 23:58, Amin becomes 63, then 3, and
            ' Auur wraps to 0, giving "00", "03" and alarm "0003". Auur is padded only when it
            ' wraps.
            If PlayLoop = True Then
                Amin = Amin + 5
                If Amin >= 60 Then
                    Amin = Amin - 60
                    Auur = (Auur + 1) Mod 24
                    If Auur < 10 Then
                        Auur = "0" & Auur
                    End If
                End If
                If Amin < 10 Then
                    Amin = "0" & Amin
                End If
                alarm = Auur & Amin
            End If
        ElseIf InStr(path, ".wav") <> 0 Or InStr(path, ".WAV") <> 0 Then
            ' WAV files play in a loop when PlayLoop is set, otherwise once.
            If PlayLoop = True Then
                SoundPlay3()
            Else
                SoundPlay2()
            End If
        End If
    End Sub
    Private Sub StartTimer5()
        mode = "metronome"
        lastmode = "clock"
        PrepareMoreMenu()
        MenuItem14.Checked = True
        Label9.ForeColor = Color.Magenta
        QuickFontCheck()

        lblTIMER1.Visible = True

        Me.Text = "Metronome"
        ' Clears the menu before setting it, so MainMenu5 is attached again even if it was already
        ' the form's menu.
        Me.Menu = Nothing
        Me.Menu = MainMenu5

        Timer6.Enabled = True

        Timer5.Enabled = True

    End Sub
    Private Sub StopTimer5(ByVal sender As System.Object, ByVal e As System.EventArgs)
        MenuItem24_Click(Me, e)
    End Sub
    Private Sub mTimer()
        SoundPlay1()
    End Sub
    Private Sub CountdownTimer()
        ' Counts down one second, borrowing from minutes and hours. For 1:00:00 the result is
        ' 0:59:59.
        Csec = Csec - 1
        If Csec < 0 Then
            Csec = 59
            Cmin = Cmin - 1
        End If
        If Cmin < 0 Then
            Cmin = 59
            Cuur = Cuur - 1
        End If
        ' Going below 0:00:00 pins all fields to zero and leaves the label as it was.
        ' CountdownCheck then sees the all-zero state.
        If Cuur < 0 Then
            Cuur = 0
            Cmin = 0
            Csec = 0
        Else
            CTsec = ""
            CTmin = ""
            CTuur = ""
            If Csec < 10 Then
                CTsec = "0" & Csec
            Else
                CTsec = Csec
            End If
            If Cmin < 10 Then
                CTmin = "0" & Cmin
            Else
                CTmin = Cmin
            End If
            If Cuur < 10 And Cuur <> "" Then
                CTuur = "0" & Cuur
            Else
                CTuur = Cuur
            End If
            lblTIMER1.Text = CTuur & ":" & CTmin & ":" & CTsec
            Refresh()
        End If
    End Sub
    Private Sub CountdownCheck()
        Dim i, j
        ' Both countdown timers are turned off first, so the alert below runs only once.
        If Cuur = 0 And Cmin = 0 And Csec = 0 Then
            Timer8.Enabled = False
            Timer9.Enabled = False
            If cAction = "s" Then
                ' Three rounds of three triple beeps. Each inner pass sleeps 1000 ms, plus 1000 ms
                ' per round, so about 12 s in all. Playback is async, so the sleeps space out the
                ' beeps while blocking the UI thread.
                For j = 1 To 3
                    For i = 1 To 3
                        SoundPlay1()
                        Threading.Thread.Sleep(100)
                        SoundPlay1()
                        Threading.Thread.Sleep(100)
                        SoundPlay1()
                        Threading.Thread.Sleep(800)
                    Next
                    Threading.Thread.Sleep(1000)
                Next
            ElseIf cAction = "m" Then
                DetermineWave()
            End If
        End If
    End Sub
    Private Sub Blink()
        ' Both labels follow lblTIMER1's state, so they toggle together.
        If lblTIMER1.Visible = True Then
            lblTIMER1.Visible = False
            lblFRAC1.Visible = False
        Else
            lblTIMER1.Visible = True
            lblFRAC1.Visible = True
        End If
    End Sub
    Private Sub LogPower()
        If PowerLog = True Then
            Dim Retval As Int32
            Dim ProcInfo As PROCESS_INFORMATION
            Dim strApp As String = AppDir() & "BatteryLog.exe"
            ProcInfo = New PROCESS_INFORMATION
            ' A nonzero return means the process started. Both returned handles are then closed,
            ' because the form never waits on the child.
            Retval = CreateProcess(strApp, 0, 0, 0, 0, 0, 0, 0, 0, ProcInfo)
            If Retval > 0 Then
                CloseHandle(ProcInfo.hProcess)
                CloseHandle(ProcInfo.hThread)
            End If
        End If
    End Sub
    Private Sub WakeUpForm()
        If AllowSuspend = False Then
            Dim Retval As Int32
            Dim ProcInfo As PROCESS_INFORMATION
            Dim strApp As String = AppDir() & "ExecApp.exe"
            ProcInfo = New PROCESS_INFORMATION
            ' Launches ExecApp.exe from the application folder, only when suspend is not allowed.
            Retval = CreateProcess(strApp, 0, 0, 0, 0, 0, 0, 0, 0, ProcInfo)
            If Retval > 0 Then
                CloseHandle(ProcInfo.hProcess)
                CloseHandle(ProcInfo.hThread)
            End If
        End If
    End Sub
#Region " Form Modes "
    Private Sub StartClock()
        lastmode = "clock"
        PrepareMoreMenu()
        MenuItem12.Checked = True
        Label9.ForeColor = Color.Cyan

        Me.Text = "Clock"
        Me.Menu = Nothing
        Me.Menu = MainMenu5
        lblTIMER1.Visible = True

        QuickFontCheck()

        Timer6.Enabled = True
    End Sub
    ''' <summary>
    ''' Positions lblTIMER1 for sizes 20, 22 and 24. Any other size leaves it as it is. The values
    ''' match the no-decimals layout in DetermineFontsize and UpdateDecimals, so change them
    ''' together.
    ''' </summary>
    Private Sub QuickFontCheck()
        If FontSize = 20 Then
            lblTIMER1.Left = 40
            lblTIMER1.Width = 92
        ElseIf FontSize = 22 Then
            lblTIMER1.Left = 39
            lblTIMER1.Width = 100
        ElseIf FontSize = 24 Then
            lblTIMER1.Left = 28
            lblTIMER1.Width = 114
        End If
    End Sub
    Private Sub StartStopwatch()
        lastmode = "stopwatch"
        PrepareMoreMenu()
        MenuItem11.Checked = True
        Label9.ForeColor = Color.Blue

        Me.Text = "Stopwatch"
        Me.Menu = Nothing
        Me.Menu = MainMenu1
        lblTIMER1.Visible = True
        lblFRAC1.Visible = True
        ' The second clock label and its timer run only when SecondTimer is on.
        If SecondTimer = True Then
            lblTIMER2.Visible = True
            Timer4.Enabled = True
        End If
        ' UpdateDecimals must run before Timer1 starts, because aTimer divides by frac.
        UpdateDecimals()

        Timer1.Enabled = True
    End Sub
    Private Sub DetermineFontsize()
        If FontSize = 20 Then
            lblFRAC1.Font = New Font("Nina", 12, FontStyle.Regular)
            lblTIMER1.Font = New Font("Nina", 19.8, FontStyle.Regular)
            lblTIMER1.Left = 36
            lblTIMER1.Width = 92
            lblFRAC1.Left = 130
            lblFRAC1.Top = 73
        ElseIf FontSize = 22 Then
            lblFRAC1.Font = New Font("Nina", 13.8, FontStyle.Regular)
            lblTIMER1.Font = New Font("Nina", 22.2, FontStyle.Regular)
            lblTIMER1.Left = 20
            lblTIMER1.Width = 100
            lblFRAC1.Left = 126
            lblFRAC1.Top = 75
        ElseIf FontSize = 24 Then
            lblFRAC1.Font = New Font("Nina", 13.8, FontStyle.Regular)
            lblTIMER1.Font = New Font("Nina", 24, FontStyle.Regular)
            lblTIMER1.Left = 11
            lblTIMER1.Width = 110
            lblFRAC1.Left = 125
            lblFRAC1.Top = 78
        End If
        ' With no decimals the fraction label is hidden, so lblTIMER1 is moved to the wider
        ' centred layout.
        If decimals = 0 Then
            If FontSize = 20 Then
                lblTIMER1.Left = 40
                lblTIMER1.Width = 92
            ElseIf FontSize = 22 Then
                lblTIMER1.Left = 39
                lblTIMER1.Width = 100
            ElseIf FontSize = 24 Then
                lblTIMER1.Left = 28
                lblTIMER1.Width = 114
            End If
        End If
    End Sub
    ''' <summary>
    ''' An unrecognised mode leaves every mode item unchecked.
    ''' </summary>
    Private Sub DetermineMenuCheck()
        If mode = "stopwatch" Then
            MenuItem11.Checked = True
        ElseIf mode = "clock" Then
            MenuItem12.Checked = True
        ElseIf mode = "alarm" Then
            MenuItem13.Checked = True
        ElseIf mode = "metronome" Then
            MenuItem14.Checked = True
        ElseIf mode = "countdown" Then
            MenuItem15.Checked = True
        End If
    End Sub
    ''' <summary>
    ''' Common reset before entering any mode. Callers re-enable what they need afterwards.
    ''' </summary>
    Private Sub PrepareMoreMenu()
        LastClick = "reset"
        StopAllTimers()
        TimerIsRunning = False
        lblTIMER1.Visible = False
        lblFRAC1.Visible = False
        lblTIMER2.Visible = False
        UncheckMenuItems()

    End Sub
    Private Sub StopAllTimers()
        Timer1.Enabled = False
        Timer2.Enabled = False
        Timer4.Enabled = False
        Timer5.Enabled = False
        Timer6.Enabled = False
        Timer7.Enabled = False
        Timer8.Enabled = False
        Timer9.Enabled = False
        Timer10.Enabled = False
    End Sub
    Private Sub UncheckMenuItems()
        MenuItem11.Checked = False
        MenuItem12.Checked = False
        MenuItem13.Checked = False
        MenuItem14.Checked = False
        MenuItem15.Checked = False
    End Sub
    Private Sub UpdateDecimals()
        ' The display is zeroed only when the timer is idle, so changing decimals mid-run keeps
        ' the shown time.
        If TimerIsRunning = False Then
            lblTIMER1.Text = "00:00:00"
            lblTIMER2.Text = "00:00:00"
        End If
        lblTIMER1.Visible = True
        lblFRAC1.Visible = True
        Label9.ForeColor = Color.Blue
        ' frac is 10^(6 - decimals), so aTimer's microsecond fraction comes out with exactly that
        ' many digits. For decimals 2, frac is 10000. A value outside 0–6 leaves frac unchanged.
        If decimals = 0 Then
            frac = 1000000
            lblFRAC1.Visible = False
            If FontSize = 20 Then
                lblTIMER1.Left = 40
                lblTIMER1.Width = 92
            ElseIf FontSize = 22 Then
                lblTIMER1.Left = 39
                lblTIMER1.Width = 100
            ElseIf FontSize = 24 Then
                lblTIMER1.Left = 28
                lblTIMER1.Width = 114
            End If
        Else
            If decimals = 1 Then
                frac = 100000
                lblFRAC1.Text = "0"
            ElseIf decimals = 2 Then
                frac = 10000
                lblFRAC1.Text = "00"
            ElseIf decimals = 3 Then
                frac = 1000
                lblFRAC1.Text = "000"
            ElseIf decimals = 4 Then
                frac = 100
                lblFRAC1.Text = "0000"
            ElseIf decimals = 5 Then
                frac = 10
                lblFRAC1.Text = "00000"
            ElseIf decimals = 6 Then
                frac = 1
                lblFRAC1.Text = "000000"
            End If
            DetermineFontsize()
        End If
    End Sub
#End Region
    Private Function AppDir() As String
        Dim strName As String
        Dim strDir As String
        ' The folder of the first module, trailing separator included. For "\Apps\Sw\Sw.exe" the
        ' result is "\Apps\Sw\". With no separator, LastIndexOf returns -1 and the result is
        ' empty.
        strName = System.Reflection.Assembly.GetExecutingAssembly.GetModules()(0).FullyQualifiedName
        strDir = strName.Substring(0, strName.LastIndexOf(IO.Path.DirectorySeparatorChar) + 1)
        Return strDir
    End Function
    Private Sub SoundPlay1()
        SndPlaySound(AppDir() & "snd01.wav", SoundFlags.Async)
    End Sub
    Private Sub SoundPlay2()
        SndPlaySound(AppDir() & path, SoundFlags.Async)
    End Sub
    Private Sub SoundPlay3()
        ' The Loop flag keeps the sound repeating until StopSound is called.
        SndPlaySound(AppDir() & path, SoundFlags.Async Or SoundFlags.Loop Or SoundFlags.Filename)
    End Sub
    Private Sub StopSound()
        ' Passing a null pointer to the Win32 sound API stops the sound that is playing.
        SndPlaySound(IntPtr.Zero, SoundFlags.Async)
    End Sub
    Private Function PlaySound()
        Const APPLICATION_NAME As String = "\Windows\wmplayer.exe"
        Dim strParam As String
        ' The path is passed to the player as is, without the AppDir prefix that the WAV routines
        ' add.
        strParam = path
        Dim ProcInfo As New PROCESS_INFORMATION
        Dim Retval As Int32 = CreateProcess(APPLICATION_NAME, strParam, 0, 0, 0, 0, 0, 0, 0, ProcInfo)
        If Retval > 0 Then
            CloseHandle(ProcInfo.hProcess)
            CloseHandle(ProcInfo.hThread)
        End If
    End Function
#Region " OpenNETCF & SetInputMode "
    Public Shared Sub SetInputMode(ByVal ctrl As System.Windows.Forms.Control, ByVal mode As InputMode)
        Const GW_CHILD As Integer = 5 'get first child window handle
        Const EM_SETINPUTMODE As Short = &HDE 'sets the input mode

        ' Capturing the mouse briefly is how the control's window handle is obtained through
        ' GetCapture.
        ctrl.Capture = True
        Dim hWnd As IntPtr = GetCapture() 'get toppparent
        ctrl.Capture = False
        Dim hTargetWnd As IntPtr = GetWindow(hWnd, GW_CHILD) 'find the actual child window
        SendMessage(hTargetWnd, EM_SETINPUTMODE, 0, mode)
    End Sub
#End Region
End Class
End Namespace
