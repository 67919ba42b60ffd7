' Handles the form's menu commands for entering alarm, metronome and countdown modes, for the
' configuration, about and help screens, and for exit, and routes each timer's Tick to its worker
' routine. Each input screen is a panel with its own main menu. Opening it shows and enables the
' panel's controls and swaps Me.Menu; accepting or cancelling hides them again and puts back
' MainMenu5 or MainMenu1. The shared strings mode and lastmode track the current and previous
' mode, and cancelling returns to the stopwatch only if that was the last mode, otherwise to the
' clock. The modes run on timers: Timer6 the clock, Timer7 the alarm, Timer5 the metronome, and
' Timer8 with Timer9 the countdown.
Imports System.Data.OleDb
Imports OpenNETCF.Windows.Forms
Namespace Stopwatch
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Accepts the alarm screen. The time is read as four digits HHMM: the first two become Auur
    ''' and the last two Amin. Any rejected or unreadable entry sends the user back to the alarm
    ''' screen through MenuItem13_Click.
    ''' </summary>
    Private Sub MenuItem19_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem19.Click

        ' When LastClick is "8", the stored alarm and path are kept and the text boxes are not
        ' read.
        If LastClick <> "8" Then
            alarm = TextBox1.Text
            path = TextBox2.Text
        End If
        Try
        ' Only entries of four or more characters below 2400 pass. "730" is rejected for its
        ' length, while "0730" gives Auur "07" and Amin "30". Or evaluates every test, so an entry
        ' that cannot convert fails in the >= 2400 comparison and reaches the Catch, which reopens
        ' the same screen.
        If Len(alarm) <= 3 Or alarm >= 2400 Or Not IsNumeric(alarm) Then
            MenuItem13_Click(Me, e)
        Else
            If IsNumeric(alarm) Then
                Auur = Mid(alarm, 1, 2)
                Amin = Mid(alarm, 3, 2)
            End If
            alarm = Auur & Amin
            path = TextBox2.Text
            PrepareMoreMenu()
            ShowMainAForm()
            QuickFontCheck()
            MenuItem13.Checked = True
            Label9.ForeColor = Color.Yellow
            ' Any sound still playing is stopped before Timer6 (clock display) and Timer7 (alarm
            ' check) start.
            StopSound()
            Timer6.Enabled = True
            Timer7.Enabled = True
            lblTIMER1.Visible = True
            Me.Text = ("Alarm")
        End If
        Catch ex As Exception
            MenuItem13_Click(Me, e)
        End Try
        Me.Focus()
        Me.Refresh()
    End Sub
    ''' <summary>
    ''' Cancels the alarm screen and returns to the previous mode. A previous clock, alarm,
    ''' countdown or metronome mode all become the plain clock, and lastmode is reset to "clock" as
    ''' well, so the title comes out as "Clock".
    ''' </summary>
    Private Sub MenuItem20_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem20.Click
        ShowMainAForm()
        If lastmode = "stopwatch" Then
            mode = "stopwatch"
            MenuItem11.Checked = True
            Label9.ForeColor = Color.Blue
            UpdateDecimals()
            lblTIMER1.Visible = True
            lblFRAC1.Visible = True
        ElseIf lastmode = "clock" Or lastmode = "alarm" Or lastmode = "countdown" Or lastmode = "metronome" Then
            lastmode = "clock"
            mode = "clock"
            PrepareMoreMenu()
            QuickFontCheck()
            MenuItem12.Checked = True
            Label9.ForeColor = Color.Cyan
            lblTIMER1.Visible = True
            lblFRAC1.Visible = False
            Timer6.Enabled = True


        End If

        Me.Text = PCase(lastmode)
        Me.Focus()
        Me.Refresh()

    End Sub
    ''' <summary>
    ''' Closes the alarm settings panel. Each of its fields is both disabled and hidden so that none
    ''' keeps input, and the clock-style MainMenu5 is restored.
    ''' </summary>
    Private Sub ShowMainAForm()
        Panel4.Visible = False
        Panel4.SendToBack()
        TextBox1.Enabled = False
        TextBox2.Enabled = False
        ComboBox2.Enabled = False
        ComboBox3.Enabled = False
        ComboBox4.Enabled = False
        CheckBox3.Enabled = False

        TextBox1.Visible = False
        TextBox2.Visible = False
        ComboBox2.Visible = False
        ComboBox3.Visible = False
        ComboBox4.Visible = False
        CheckBox3.Visible = False


        ' The menu is cleared before the new one is assigned, and every screen switch in this form
        ' uses this same two-step swap.
        Me.Menu = Nothing
        Me.Menu = Me.MainMenu5
    End Sub

    ''' <summary>
    ''' Starts the metronome. The current mode is saved in lastmode first so that cancelling
    ''' elsewhere can return to it.
    ''' </summary>
    Private Sub MenuItem14_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem14.Click
        lastmode = mode
        mode = "metronome"
        PrepareMoreMenu()
        MenuItem14.Checked = True
        Try
            ' The prompt shows the current Frequency as its default, so pressing OK keeps the last
            ' interval.
            Frequency = InputBox("Timing in Milliseconds:", "Metronome", Frequency)
            ' Intervals of 100 ms or less fall back to 1000. For example, an entry of 50 gives a
            ' 1000 ms beat and 250 gives 250 ms.
            If Not Frequency > 100 Then Frequency = 1000
            Timer5.Interval = Frequency
            Timer6.Enabled = True
            Timer5.Enabled = True
            Label9.ForeColor = Color.Magenta
        Catch ex As Exception
            ' An entry that cannot be used as a number lands here. The interval is reset to 1000,
            ' but Timer5 and Timer6 are not enabled on this path.
            Frequency = 1000
            Timer5.Interval = Frequency
        End Try
        QuickFontCheck()
        lblTIMER1.Visible = True
        If Not IsNumeric(Frequency) Then StartClock()

        Me.Text = ("Metronome")
        Me.Refresh()

    End Sub
    ''' <summary>
    ''' Opens the countdown entry panel, filled in with the last countdown value and with the action
    ''' box that matches cAction ("m" selects CheckBox8, anything else CheckBox7).
    ''' </summary>
    Private Sub MenuItem15_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem15.Click
        lblTIMER1.Visible = False
        lblFRAC1.Visible = False
        TextBox3.Text = countdown
        If cAction = "m" Then
            CheckBox8.Checked = True
        Else
            CheckBox7.Checked = True
        End If
        Panel7.Visible = True
        Panel7.BringToFront()
        TextBox3.Enabled = True
        CheckBox7.Enabled = True
        CheckBox8.Enabled = True
        ' The text box is switched to numeric entry so the phone keypad types digits directly.
        SetInputMode(TextBox3, Form1.InputMode.Numbers)

        Menu = Nothing
        Menu = MainMenu7
        Me.Text = "Countdown"
        TextBox3.Focus()
        Me.Refresh()
    End Sub
    ''' <summary>
    ''' Accepts the countdown screen. The entry is HMM or HHMM with at most 99 hours 59 minutes, and
    ''' it ends in countdown mode with Timer8 and Timer9 running and Csec starting at 0.
    ''' </summary>
    Private Sub MenuItem24_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem24.Click

        ' When LastClick is "9", the stored countdown is used and TextBox3 is not read.
        If LastClick <> "9" Then
            countdown = TextBox3.Text
        End If
        Try

            ' CheckBox7 and CheckBox8 act as a pair: CheckBox7 gives action "s" and is preferred
            ' if both are ticked, and CheckBox8 gives "m". If neither is ticked, CheckBox7 is
            ' ticked and "s" is used.
            If CheckBox7.Checked = True Then
                cAction = "s"
            ElseIf CheckBox8.Checked = True Then
                cAction = "m"
            Else
                CheckBox7.Checked = True
                cAction = "s"
            End If
            ' 9959 is the largest valid HHMM value. Or evaluates both tests, so an entry that
            ' cannot be compared as a number raises an exception here and reaches the Catch, which
            ' cancels the screen instead of reopening it.
            If countdown > 9959 Or Not IsNumeric(countdown) Then
                MenuItem15_Click(Me, e)
            ElseIf Len(countdown) <= 3 Then
                ' A three-digit entry is padded to four digits. For example, "530" becomes "0530",
                ' which gives Cuur "05" and then "5", and Cmin "30".
                countdown = "0" & countdown
                Cuur = Mid(countdown, 1, 2)
                Cmin = Mid(countdown, 3, 2)
                countdown = (Cuur & Cmin)
                ' The leading zero is dropped from the hours so that "05" is kept as "5".
                If Mid(Cuur, 1, 1) = "0" Then
                    Cuur = Mid(Cuur, 2, 1)
                End If
                ' Minutes above 59 are rejected. "0560" reopens the entry screen rather than
                ' starting the countdown.
                If Cmin > 59 Then
                    MenuItem15_Click(Me, e)
                Else
                    Csec = 0
                    lastmode = mode
                    mode = "countdown"
                    PrepareMoreMenu()
                    Panel7.Visible = False
                    TextBox3.Enabled = False
                    CheckBox7.Enabled = False
                    CheckBox8.Enabled = False
                    Menu = Nothing
                    Menu = MainMenu5
                    MenuItem15.Checked = True
                    QuickFontCheck()
                    lblTIMER1.Visible = True
                    Label9.ForeColor = Color.Red
                    Timer8.Enabled = True
                    Timer9.Enabled = True
                    Me.Text = "Countdown"
                    Me.Refresh()
                End If
            Else
                ' This is the four-digit path. "1245" gives Cuur "12" and Cmin "45", and the same
                ' minute check applies before the shared start-up steps below.
                If IsNumeric(countdown) Then
                    Cuur = Mid(countdown, 1, 2)
                    Cmin = Mid(countdown, 3, 2)
                    countdown = (Cuur & Cmin)
                    If Mid(Cuur, 1, 1) = "0" Then
                        Cuur = Mid(Cuur, 2, 1)
                    End If
                    If Cmin > 59 Then
                        MenuItem15_Click(Me, e)
                        ' Exit Sub is needed here because the start-up steps below sit outside
                        ' this If and would otherwise still run.
                        Exit Sub
                    End If
                End If
                Csec = 0
                lastmode = mode
                mode = "countdown"
                PrepareMoreMenu()
                Panel7.Visible = False
                TextBox3.Enabled = False
                CheckBox7.Enabled = False
                CheckBox8.Enabled = False
                Menu = Nothing
                Menu = MainMenu5
                MenuItem15.Checked = True
                QuickFontCheck()
                lblTIMER1.Visible = True
                Label9.ForeColor = Color.Red

                Timer8.Enabled = True
                Timer9.Enabled = True
                Me.Text = "Countdown"
                Me.Refresh()

            End If
        Catch ex As Exception
            ' Any failure while the entry is parsed cancels the screen and restores the previous
            ' mode through MenuItem25_Click.
            MenuItem25_Click(Me, e)
        End Try
    End Sub
    ''' <summary>
    ''' Cancels the countdown screen. It hides the panel, restores MainMenu5 and returns to the
    ''' stopwatch or the clock, following the same rules as the alarm cancel.
    ''' </summary>
    Private Sub MenuItem25_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem25.Click
        Panel7.Visible = False
        TextBox3.Enabled = False
        CheckBox7.Enabled = False
        CheckBox8.Enabled = False

        Menu = Nothing
        Menu = MainMenu5

        UpdateDecimals()
        If lastmode = "stopwatch" Then
            mode = "stopwatch"
            MenuItem11.Checked = True
            Label9.ForeColor = Color.Blue
            lblTIMER1.Visible = True
            lblFRAC1.Visible = True
        ElseIf lastmode = "clock" Or lastmode = "alarm" Or lastmode = "countdown" Or lastmode = "metronome" Then
            lastmode = "clock"
            mode = "clock"
            PrepareMoreMenu()
            lblTIMER1.Visible = True
            MenuItem12.Checked = True
            Label9.ForeColor = Color.Cyan
            Timer6.Enabled = True
        End If

        Me.Text = PCase(lastmode)
        Me.Refresh()
    End Sub
    ''' <summary>
    ''' Opens the configuration panel. Its check boxes show the current flags, and ComboBox5 lists
    ''' the timers whose interval can be changed.
    ''' </summary>
    Private Sub MenuItem17_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem17.Click
        Menu = Nothing
        Menu = MainMenu8

        lblTIMER1.Visible = False
        lblFRAC1.Visible = False
        lblTIMER2.Visible = False
        Panel8.Visible = True
        Label14.Enabled = True
        CheckBox9.Enabled = True
        CheckBox10.Enabled = True
        CheckBox11.Enabled = True
        CheckBox12.Enabled = True
        CheckBox13.Enabled = True
        Label15.Enabled = True
        Label16.Enabled = True
        ComboBox5.Enabled = True
        Panel9.Enabled = True
        Panel9.Visible = True
        Label17.Enabled = True
        TextBox4.Enabled = True
        ' The list is cleared first because this runs on every visit, and without the clear the
        ' entries would be added again each time. MenuItem27_Click matches the exact texts below,
        ' so they must stay identical there.
        ComboBox5.Items.Clear()
        ComboBox5.Items.Add("1 - stopwatch 1")
        ComboBox5.Items.Add("2 - clock 1")
        ComboBox5.Items.Add("3 - clock 2")
        ComboBox5.Items.Add("4 - alarm")
        ComboBox5.Items.Add("5 - metronome")
        ComboBox5.Items.Add("6 - countdown")
        ComboBox5.Items.Add("7 - countdown check")
        ComboBox5.Items.Add("8 - blink")
        ComboBox5.Items.Add("9 - no suspend")
        ComboBox5.Items.Add("10 - power log")

        SetInputMode(TextBox4, Form1.InputMode.Numbers)
        Panel8.BringToFront()
        Me.Text = ("Configuration")
        CheckBox9.Focus()
        ' A box is ticked when its flag is set; otherwise it keeps whatever state it already had.
        If AllowSuspend = True Then CheckBox9.Checked = True
        If LightOn = True Then CheckBox10.Checked = True
        If SecondTimer = True Then CheckBox11.Checked = True
        If fDecimalSwitch = True Then CheckBox12.Checked = True
        If PowerLog = True Then CheckBox13.Checked = True

        Me.Refresh()

    End Sub
    ''' <summary>
    ''' Applies the configuration. Each flag is copied from its box, and the backlight and the
    ''' power-log timer follow their flags at once.
    ''' </summary>
    Private Sub MenuItem27_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem27.Click
        If CheckBox9.Checked = True Then
            AllowSuspend = True
        ElseIf CheckBox9.Checked = False Then
            AllowSuspend = False
        End If
        If CheckBox10.Checked = True Then
            LightOn = True
            ' The backlight is held while LightOn is set and released when it is cleared.
            ' MenuItem9_Click also releases it on exit.
            light.Activate()
        ElseIf CheckBox10.Checked = False Then
            LightOn = False
            light.Release()
        End If

        If CheckBox11.Checked = True Then
            SecondTimer = True
        ElseIf CheckBox11.Checked = False Then
            SecondTimer = False
        End If

        If CheckBox12.Checked = True Then
            fDecimalSwitch = True
        ElseIf CheckBox12.Checked = False Then
            fDecimalSwitch = False
        End If

        If CheckBox13.Checked = True Then
            PowerLog = True
            Timer11.Enabled = True
        ElseIf CheckBox13.Checked = False Then
            PowerLog = False
            Timer11.Enabled = False
        End If

        ' Only the selected timer gets the new interval. The labels do not follow timer numbers:
        ' "9 - no suspend" sets Timer2, "2 - clock 1" sets Timer6 and "3 - clock 2" sets Timer4.
        ' With nothing selected, or no number of 1 or more typed, no interval changes.
        If Not IsNumeric(TextBox4.Text) OrElse CDbl(TextBox4.Text) < 1 Then
        ElseIf ComboBox5.SelectedItem = "1 - stopwatch 1" Then
            Timer1.Interval = TextBox4.Text
        ElseIf ComboBox5.SelectedItem = "9 - no suspend" Then
            Timer2.Interval = TextBox4.Text
        ElseIf ComboBox5.SelectedItem = "3 - clock 2" Then
            Timer4.Interval = TextBox4.Text
        ElseIf ComboBox5.SelectedItem = "5 - metronome" Then
            Timer5.Interval = TextBox4.Text
        ElseIf ComboBox5.SelectedItem = "2 - clock 1" Then
            Timer6.Interval = TextBox4.Text
        ElseIf ComboBox5.SelectedItem = "4 - alarm" Then
            Timer7.Interval = TextBox4.Text
        ElseIf ComboBox5.SelectedItem = "6 - countdown" Then
            Timer8.Interval = TextBox4.Text
        ElseIf ComboBox5.SelectedItem = "7 - countdown check" Then
            Timer9.Interval = TextBox4.Text
        ElseIf ComboBox5.SelectedItem = "8 - blink" Then
            Timer10.Interval = TextBox4.Text
        ElseIf ComboBox5.SelectedItem = "10 - power log" Then
            Timer11.Interval = TextBox4.Text
        End If

        ' Closing the panel and returning to the main view happen only after all the values are
        ' applied.
        MainFormCFG()
        Me.Refresh()
    End Sub
    ''' <summary>
    ''' Cancels the configuration. The flags and intervals are left unchanged, because only
    ''' MenuItem27_Click reads the boxes.
    ''' </summary>
    Private Sub MenuItem28_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem28.Click
        MainFormCFG()
        Me.Refresh()
    End Sub
    ''' <summary>
    ''' Hides and disables every configuration control and returns to the view for the current mode.
    ''' In stopwatch mode that is MainMenu1 with the fraction label; in any other known mode it is
    ''' the clock view on MainMenu5, titled "Clock".
    ''' </summary>
    Private Sub MainFormCFG()
        Panel8.Visible = False
        Label14.Enabled = False
        CheckBox9.Enabled = False
        CheckBox10.Enabled = False
        CheckBox11.Enabled = False
        CheckBox12.Enabled = False
        CheckBox13.Enabled = False
        Label15.Enabled = False
        ComboBox5.Enabled = False
        Panel9.Enabled = False
        TextBox4.Enabled = False
        Label16.Enabled = False
        Label17.Enabled = False
        PrepareMoreMenu()
        If mode = "stopwatch" Then
            MenuItem11.Checked = True
            Label9.ForeColor = Color.Blue
            Me.Text = "Stopwatch"
            Menu = Nothing
            Menu = MainMenu1
            lblTIMER1.Visible = True
            lblFRAC1.Visible = True
            ' The second timer line and its Timer4 are shown only when SecondTimer is set.
            If SecondTimer = True Then
                lblTIMER2.Visible = True
                Timer4.Enabled = True
            End If
        ElseIf mode = "clock" Or mode = "alarm" Or mode = "countdown" Or mode = "metronome" Then
            MenuItem12.Checked = True
            Label9.ForeColor = Color.Cyan
            Me.Text = "Clock"
            Menu = Nothing
            Menu = MainMenu5
            ' TimerIsRunning is cleared on the clock path before the clock display restarts.
            TimerIsRunning = False
            QuickFontCheck()
            lblTIMER1.Visible = True
            Timer6.Enabled = True
        End If
        ' The settings fields just disabled can keep the keyboard on the desktop: give it back to the form.
        Focus()

    End Sub

    ''' <summary>
    ''' Shows the about box with the battery levels and the power source read from a new
    ''' Powerstatus.
    ''' </summary>
    Private Sub MenuItem22_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem22.Click

        Dim power As New Powerstatus
        Dim currentac As String
        Dim currentb2 As String
        ' ac = 1 at 100% means external power only, ac = 1 below 100% means charging, and ac = 0
        ' means battery. Any other combination leaves currentac empty.
        If power.ac = 1 And power.b1 = 100 Then
            currentac = "[AC/DC Power]"
        ElseIf power.ac = 1 And power.b1 < 100 Then
            currentac = "[AC/DC Power & Charging]"
        ElseIf power.ac = 0 Then
            currentac = "[Battery Power]"
        End If
        ' The second battery line appears only for readings up to 100. Anything higher leaves an
        ' empty line.
        If power.b2 <= 100 Then
            currentb2 = "battery 2: " & power.b2 & "%"
        Else
            currentb2 = ""
        End If
        MsgBox("Stopwatch, Clock, Alarm, Countdown and Metronome" & vbCrLf & _
        "for Windows Mobile 2003 (Smartphone Edition)" & vbCrLf & vbCrLf & _
        "Alex Sample © 2004" & vbCrLf & _
        "info@author.example" & vbCrLf & _
        "battery 1: " & power.b1 & "%" & vbCrLf & currentb2 & vbCrLf & currentac, MsgBoxStyle.Information + MsgBoxStyle.OKOnly, _
        "Stopwatch")
        ' As after the trial reminder: the closed box leaves the keyboard with no window.
        Focus()
        ' The reference is dropped once the box has closed.
        power = Nothing

    End Sub
    ''' <summary>
    ''' Opens help.htm from the application folder in the device browser, using CreateProcess with
    ''' no other options.
    ''' </summary>
    Private Sub MenuItem23_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem23.Click

        Const Browser = "\Windows\iexplore.exe"
        Dim Target As String = AppDir() & "help.htm"
        Dim procInfo As PROCESS_INFORMATION
        Dim nResult As Integer
        nResult = CreateProcess(Browser, Target, 0, 0, 0, 0, 0, 0, 0, procInfo)

        ' A non-zero result means the process started. The form never waits on it, so both
        ' returned handles are closed right away rather than kept open.
        If nResult > 0 Then
            CloseHandle(procInfo.hProcess)
            CloseHandle(procInfo.hThread)
        End If

    End Sub
    ''' <summary>
    ''' Exits the program. The state is written first with WriteFile, and the backlight is released
    ''' only if it is held.
    ''' </summary>
    Private Sub MenuItem9_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem9.Click
        WriteFile()
        keepopen = False
        If LightOn = True Then
            light.Release()
            light = Nothing
        End If
        swatch = Nothing
        ' A failure in StopSound is ignored so that it cannot stop the application from closing.
        Try
            StopSound()
        Catch ex As Exception
        End Try

        Application.Exit()
    End Sub

    ''' <summary>
    ''' Runs one stopwatch step through aTimer, then arms Timer2 so that the form is woken and
    ''' redrawn.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        aTimer()
        Timer2.Enabled = True
    End Sub

    ''' <summary>
    ''' Timer2 (listed in configuration as "9 - no suspend") wakes the form with WakeUpForm, then
    ''' refocuses and repaints it.
    ''' </summary>
    Private Sub Timer2_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer2.Tick
        WakeUpForm()
        Me.Focus()
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' Timer4 drives the second timer line, which MainFormCFG shows when SecondTimer is set.
    ''' </summary>
    Private Sub Timer4_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer4.Tick
        aaClockTimer()

    End Sub

    Private Sub Timer5_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer5.Tick
        mTimer()
    End Sub

    ''' <summary>
    ''' Each clock step also arms Timer2, in the same way as the stopwatch step does.
    ''' </summary>
    Private Sub Timer6_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer6.Tick
        ClockTimer()
        Timer2.Enabled = True
    End Sub

    Private Sub Timer7_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer7.Tick
        AlarmTimer()
    End Sub

    ''' <summary>
    ''' Timer8 counts the countdown down, and Timer9 checks it in CountdownCheck. MenuItem24_Click
    ''' starts both together.
    ''' </summary>
    Private Sub Timer8_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer8.Tick
        CountdownTimer()
    End Sub
    Private Sub Timer9_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer9.Tick
        CountdownCheck()
    End Sub

    Private Sub Timer10_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer10.Tick
        Blink()
    End Sub

    ''' <summary>
    ''' Timer11 runs only while PowerLog is set, because MenuItem27_Click enables and disables it
    ''' with the flag.
    ''' </summary>
    Private Sub Timer11_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer11.Tick
        LogPower()
    End Sub

End Class
End Namespace
