Imports System.Reflection
Imports System.Windows.Forms
Imports StopWatch
Imports Xunit

' Each test starts the program's parts as modMain.Main joins them (without its message loop), with no
' TimeZones.xml and no licence key: the unregistered path.
Public Class SplitTimerTests

    ''' <summary>
    ''' Path of TimeZones.xml in the program's folder. It is deleted before each test so every test
    ''' begins with no saved zones.
    ''' </summary>
    Private ReadOnly XmlFile As String

    ''' <summary>
    ''' xUnit builds a new instance for each Fact, so this runs before every test. Functions comes
    ''' first because XmlFile needs GetAppDir. The file is deleted before DataSource and TimeZones
    ''' are built, and the exit test shows that these two load saved zones from it.
    ''' </summary>
    Public Sub New()
        pFunctions = New SPLibV.Functions
        XmlFile = IO.Path.Combine(pFunctions.GetAppDir, "TimeZones.xml")
        ' File.Delete does nothing when the file is absent, so a first run needs no check.
        IO.File.Delete(XmlFile)
        pDataSource = New DataSource
        pLicense = New License
        pClock = New Clock
        pTimeZones = New TimeZones
        ' Clears the shared form references so that no test sees a form left by an earlier one.
        pMainForm = Nothing : pTimeZoneForm = Nothing : pTimeZoneChartForm = Nothing : pHelpForm = Nothing : pRegistrationForm = Nothing
    End Sub

    ''' <summary>
    ''' Calls a private instance handler by name with (Target, EventArgs.Empty), the usual
    ''' event-handler arguments. A misspelt name gives Nothing from GetMethod, and Invoke then
    ''' throws.
    ''' </summary>
    Private Shared Sub Click(ByVal Target As Object, ByVal Handler As String)
        Target.GetType().GetMethod(Handler, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Target, New Object() {Target, EventArgs.Empty})
    End Sub

    ''' <summary>
    ''' Reads a non-public instance field declared on the object's runtime type, such as objChart or
    ''' a message box's msgbox_text.
    ''' </summary>
    Private Shared Function Field(ByVal Target As Object, ByVal Name As String) As Object
        Return Target.GetType().GetField(Name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Target)
    End Function

    ''' <summary>Runs a handler that shows a message box and answers it with the button named Answer; returns the box's text.</summary>
    Private Shared Function ClickAnswering(ByVal Target As Object, ByVal Handler As String, ByVal Answer As String) As String
        ' Stays Nothing when no modal form appears before the handler returns. The last test
        ' relies on this to show that no question was asked.
        Dim Shown As String = Nothing
        ' A Windows Forms timer ticks on the UI thread, so it also fires inside the message box's
        ' modal loop while Click is still blocked in the handler.
        Dim t As New Timer With {.Interval = 50}
        AddHandler t.Tick, Sub()
                               For Each f As Form In Application.OpenForms
                                   ' Only a modal form other than Target is answered, so the box
                                   ' raised by the handler is what gets read and clicked.
                                   If f Is Target OrElse Not f.Modal Then Continue For
                                   ' Joins the text of every child control with the private
                                   ' msgbox_text field, so the caller's Contains can match the
                                   ' message wherever the box keeps it.
                                   Shown = String.Join(" ", f.Controls.Cast(Of Control).Select(Function(c) c.Text)) & " " & CStr(Field(f, "msgbox_text"))
                                   ' Stops before clicking, so only the first box is answered and
                                   ' a second tick cannot act on a box that is closing.
                                   t.Stop()
                                   ' Mnemonic ampersands such as "&Yes" are removed before
                                   ' comparing. First throws if no button has the wanted text.
                                   f.Controls.OfType(Of Button).First(Function(b) b.Text.Replace("&", "") = Answer).PerformClick()
                                   Exit For
                               Next
                           End Sub
        t.Start()
        ' Returns only after the handler, and any box it showed, has finished. A handler that
        ' shows no box returns at once and the timer never fires.
        Click(Target, Handler)
        t.Dispose()
        Return Shown
    End Function

    <Fact>
    Public Sub TimingStartSplitStopSavesTheRunToTheSelectedZoneAndResetClears()
        ' Index 1 of the list selects pTimeZones(0), so the list has one entry ahead of the zones.
        pTimeZones.Add(New TimeZone With {.Name = "Sprint"})
        Dim f As New frmMain
        f.Show()
        f.cboTimeZones.SelectedIndex = 1
        ' On the unregistered path, Start first shows a notice that mentions the 10-second limit.
        Assert.Contains("beyond 10 seconds", ClickAnswering(f, "mnuStart_Click", "OK"))
        Threading.Thread.Sleep(40)
        f.AddSplit()
        Click(f, "mnuStop_Click")
        ' Stop saves the run as the zone's first Time. It holds two splits: AddSplit's and one
        ' more added at Stop.
        Dim Run As Time = pTimeZones(0).Times(0)
        Assert.Equal(2, Run.Splits.Count)
        Assert.Equal(f.lblTime.Text, Run.Splits(0).TimeElapsedString)
        Assert.Equal(Run.Splits(1).TimeElapsedString, Run.Splits(1).TimeElapsedSinceLastSplitString)
        Click(f, "mnuReset_Click")
        ' Reset returns the label to the zero value in the h:mm:ss:fff format.
        Assert.Equal("0:00:00:000", f.lblTime.Text)
        f.Dispose()
    End Sub

    <Fact>
    Public Sub UnregisteredClockStopsCountingAtTenSeconds()
        ' The start is moved 25 s into the past while the clock runs. Unregistered, the elapsed
        ' time is capped, so 25 s reads as 0:00:10:000.
        pClock.StartClock()
        pClock.DateStarted = pClock.DateStarted.AddSeconds(-25)
        Assert.Equal("0:00:10:000", pClock.TimeElapsedString)
        pClock.StopClock()
        ' Once stopped, elapsed is measured up to DateEnded: 3,456 ms is under the cap and shows
        ' as 0:00:03:456.
        pClock.DateStarted = pClock.DateEnded.AddMilliseconds(-3456)
        Assert.Equal("0:00:03:456", pClock.TimeElapsedString)
    End Sub

    <Fact>
    Public Sub TimeZoneAddEditDeleteTimeAndDelete()
        ' TimeZone = Nothing opens the form for a new zone, and Save adds that zone as
        ' pTimeZones(0).
        Dim f As New frmTimeZone
        f.TimeZone = Nothing
        f.Show()
        f.txtName.Text = "Laps"
        Click(f, "mnuSave_Click")
        Dim Zone As TimeZone = pTimeZones(0)
        Assert.Equal("Laps", Zone.Name)
        ' 5,000,000 ticks is 0.5 s. Setting TimeZone again loads the existing zone, so this Save
        ' renames it and writes the name through to its XML node.
        Zone.Times.Add(New Time With {.TimeElapsed = New Date(5000000)})
        f.TimeZone = Zone
        f.txtName.Text = "Laps 2"
        Click(f, "mnuSave_Click")
        Assert.Equal("Laps 2", Zone.XMLNode.Attributes("Name").Value)
        ClickAnswering(f, "mnuDeleteTime_Click", "Yes")
        Assert.Equal(0, Zone.Times.Count)
        ' Reloads the zone into the form before deleting it. The delete removes it from the
        ' collection and its node from the document.
        f.TimeZone = Zone
        ClickAnswering(f, "mnuDelete_Click", "Yes")
        Assert.Equal(0, pTimeZones.Count)
        Assert.Empty(pDataSource.DataSource.DocumentElement.ChildNodes)
        f.Dispose()
    End Sub

    <Fact>
    Public Sub ChartScalesBarsToTheLongestRunAndMovesMeasureLines()
        Dim Zone As New TimeZone With {.Name = "Chart"}
        pTimeZones.Add(Zone)
        For Each Seconds As Integer In New Integer() {4, 8}
            ' 10,000,000 ticks make one second, so the two runs last 4 s and 8 s. Each run has a
            ' single split equal to its whole time.
            Dim Run As New Time With {.TimeElapsed = New Date(Seconds * 10000000L)}
            Zone.Times.Add(Run)
            Run.Splits.Add(New Split(Run.Splits) With {.Number = 1, .TimeElapsed = Run.TimeElapsed})
        Next
        ShowTimeZoneGraph(Zone)
        Dim Chart As SWChart = CType(Field(pTimeZoneChartForm, "objChart"), SWChart)
        ' One render is made before VerticalUnit is read. The bitmap itself is not needed, so it
        ' is disposed at once.
        Chart.GetChart().Dispose()
        ' Pixels per tick equal (chart area height − 5) divided by the longest run of 80,000,000
        ' ticks. For example, a height of 205 gives 200 / 8e7 = 2.5e-6.
        Assert.Equal((Chart.ChartArea.Height - 5) / 80000000.0, Chart.VerticalUnit, 12)
        Dim Press = Sub(k As Keys) pTimeZoneChartForm.GetType().GetMethod("frmTimeZoneChart_KeyDown", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(pTimeZoneChartForm, New Object() {Nothing, New KeyEventArgs(k)})
        Press(Keys.Enter)
        Dim AtAverage As Long = Chart.MeasureLine1At
        Assert.Equal(CLng(Fix(60000000L * Chart.VerticalUnit)) + 1, AtAverage)
        Press(Keys.Down)
        Assert.Equal(AtAverage - 5, Chart.MeasureLine1At)
        Click(pTimeZoneChartForm, "mnuReset_Click")
        Assert.Equal(-1, Chart.MeasureLine1At)
        ' Adds 39 more 8-second series, giving 41 bars in all. The pixel at (53,150) must still
        ' show the first bar colour.
        For i As Integer = 1 To 39
            Chart.AddSerie(New Long() {80000000L})
        Next
        Using bmp As Drawing.Bitmap = Chart.GetChart()
            Assert.Equal(Chart.Bar1Color.ToArgb(), bmp.GetPixel(53, 150).ToArgb())
        End Using
        pTimeZoneChartForm.Dispose()
    End Sub

    <Fact>
    Public Sub HelpShowsTheUserGuideAndAboutWithItsVersion()
        ' Each ShowHelp call reuses pHelpForm and loads the requested page into its HtmlViewer.
        ShowHelp(frmHelp.HelpItem.UserGuide)
        Assert.Contains("Split", pHelpForm.HtmlViewer.Source)
        ShowHelp(frmHelp.HelpItem.About)
        Assert.Contains("Version 1.0", pHelpForm.HtmlViewer.Source)
        pHelpForm.Dispose()
    End Sub

    <Fact>
    Public Sub RegistrationShowsTheUnregisteredPageAndRefusesAWrongKey()
        ShowRegistration()
        Dim f As frmRegistration = pRegistrationForm
        ' The unregistered page contains the owner name that pFunctions reports.
        Assert.Contains(pFunctions.GetOwnerName(), f.HtmlViewer.Source)
        ' A key with spaces around it that does not match is refused with a message. The program
        ' stays unlicensed and the key box stays visible for another try.
        f.txtLicenseKey.Text = " 12ab "
        Assert.Contains("did not match", ClickAnswering(f, "mnuUnlock_Click", "OK"))
        Assert.False(pLicense.IsLicensed)
        Assert.True(f.txtLicenseKey.Visible)
        f.Dispose()
    End Sub

    <Fact>
    Public Sub ExitSavesTimeZonesXmlAndTheNextStartReadsItBack()
        Dim Zone As New TimeZone With {.Name = "Saved"}
        pTimeZones.Add(Zone)
        ' DateClocked, 12,345,678 ticks and the TimeID must all survive a write to TimeZones.xml
        ' and a fresh read.
        Dim Run As New Time With {.DateClocked = New Date(2024, 5, 6, 7, 8, 9), .TimeElapsed = New Date(12345678)}
        Zone.Times.Add(Run)
        Run.Splits.Add(New Split(Run.Splits) With {.Number = 1, .TimeElapsed = Run.TimeElapsed})
        Dim f As New frmMain
        f.Show()
        Click(f, "mnuExit_Click")
        Assert.True(f.IsDisposed)

        ' New DataSource and TimeZones objects stand for the next start. They read back the file
        ' that Exit wrote.
        pDataSource = New DataSource
        pTimeZones = New TimeZones
        Dim Back As Time = pTimeZones(0).Times(0)
        Assert.Equal("Saved", pTimeZones(0).Name)
        Assert.Equal(Run.TimeID, Back.TimeID)
        Assert.Equal(Run.DateClocked, Back.DateClocked)
        Assert.Equal(12345678L, Back.Splits(0).TimeElapsed.Ticks)
        IO.File.Delete(XmlFile)
    End Sub

    <Fact>
    Public Sub SplitsGridLosesTheFocusAtStartAndAfterReset()
        Dim f As New frmMain
        f.Show()
        ' Focuses the grid and then the combo, before and after Reset. The combo must be able to
        ' take focus back from the grid each time.
        f.dgrSplits.Focus()
        f.cboTimeZones.Focus()
        Click(f, "mnuReset_Click")
        f.dgrSplits.Focus()
        f.cboTimeZones.Focus()
        Assert.True(f.cboTimeZones.Focused)
        f.Dispose()
    End Sub

    <Fact>
    Public Sub EscapeInTheZoneListKeepsTheZoneForShowTimeZone()
        pTimeZones.Add(New TimeZone With {.Name = "Sprint"})
        Dim f As New frmMain
        f.Show()
        f.cboTimeZones.SelectedIndex = 1
        ' Escape as the desktop delivers it to the focused list: a WM_CHAR message.
        f.cboTimeZones.GetType().GetMethod("WndProc", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(f.cboTimeZones, New Object() {Message.Create(f.cboTimeZones.Handle, &H102, New IntPtr(27), IntPtr.Zero)})
        Click(f, "mnuTimeZoneShow_Click")
        Assert.Equal("Sprint", pTimeZoneForm.txtName.Text)
        pTimeZoneForm.Dispose()
        f.Dispose()
    End Sub

    <Fact>
    Public Sub ShowTimeZoneOfAZoneWithoutTimesShowsNoneOfTheLastZonesTimes()
        ' Timed has a run and Empty has none. Showing Timed first fills the second form, and
        ' showing Empty must then leave its time box blank and its split list empty.
        Dim Zone As New TimeZone With {.Name = "Timed"}
        pTimeZones.Add(Zone)
        pTimeZones.Add(New TimeZone With {.Name = "Empty"})
        Dim Run As New Time With {.TimeElapsed = New Date(5000000)}
        Zone.Times.Add(Run)
        Run.Splits.Add(New Split(Run.Splits) With {.Number = 1, .TimeElapsed = Run.TimeElapsed})
        Dim f As New frmMain
        f.Show()
        f.cboTimeZones.SelectedIndex = 1
        Click(f, "mnuTimeZoneShow_Click")
        f.cboTimeZones.SelectedIndex = 2
        Click(f, "mnuTimeZoneShow_Click")
        Assert.Equal("", pTimeZoneForm.cboTimes.Text)
        Assert.Equal(0, CType(pTimeZoneForm.dgrSplits.DataSource, Splits).Count)
        pTimeZoneForm.Dispose()
        f.Dispose()
    End Sub

    <Fact>
    Public Sub ZoneListHasTheKeysForF3AgainAfterTheStartNotice()
        Dim f As New frmMain
        f.Show()
        ' After the start notice is answered, focus must be back on the zone combo.
        ClickAnswering(f, "mnuStart_Click", "OK")
        Assert.True(f.cboTimeZones.Focused)
        f.Dispose()
    End Sub

    <Fact>
    Public Sub ZoneListHasTheKeysAgainWhenASecondScreenHidesAndAnUntouchedAddCancelsWithoutAQuestion()
        ' Sets the shared pMainForm, which is the main form the test later checks for focus.
        pMainForm = New frmMain
        pMainForm.Show()
        ShowTimeZone(Nothing)
        pTimeZoneForm.txtName.Text = "Hurdles"
        pTimeZoneForm.txtName.Modified = True ' as typing leaves it
        Click(pTimeZoneForm, "mnuSave_Click")
        ShowTimeZone(Nothing)
        ' The second ShowTimeZone(Nothing) opens an untouched new zone. Its Cancel must ask
        ' nothing, so ClickAnswering returns Nothing and "No" is never used.
        Assert.Null(ClickAnswering(pTimeZoneForm, "mnuCancel_Click", "No"))
        Assert.True(pMainForm.cboTimeZones.Focused)
        pTimeZoneForm.Dispose()
        pMainForm.Dispose()
    End Sub

End Class
