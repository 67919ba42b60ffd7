' Drives the stopwatch window: menu commands and the F3 key start, stop, resume, reset and split a
' shared clock, while a timer refreshes the elapsed-time label during a run. The splits of the
' current run are kept newest first in SplitsTemp, which is bound to the grid. On Stop, if the
' combo box has a time zone selected, the run is copied into that zone's Times as a Time with its
' Splits. That zone is remembered so that a resume can drop the entry and let the next Stop record
' the longer run. The combo box lists the zones after a placeholder at index 0, so combo index i+1
' maps to pTimeZones(i), and module events keep it in step as zones are added, renamed or deleted.
Namespace StopWatch
Public Class frmMain

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    ''' <summary>
    ''' Subscribes to the module's zone events so the combo box follows later changes, shows the
    ''' clock's current reading, and makes the Most Likely item act as Start. Split stays disabled
    ''' until a run begins.
    ''' </summary>
    Private Sub frmMain_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        AddHandler modMain.TimeZoneUpdated, AddressOf TimeZoneUpdated
        AddHandler modMain.TimeZoneDeleted, AddressOf TimeZoneDeleted
        AddHandler modMain.TimeZoneAdded, AddressOf TimeZoneAdded

        lblTime.Text = modMain.pClock.TimeElapsedString
        mnuMostLikely.Text = mnuStart.Text

        mnuSplit.Enabled = False
        dgrSplits.DataSource = SplitsTemp

        ' The placeholder shifts every zone down by one, which is why the handlers below add or
        ' subtract 1 between combo indexes and pTimeZones positions.
        cboTimeZones.Items.Add("Select TimeZone")
        cboTimeZones.SelectedIndex = 0

        Dim objTimeZoneTemp As TimeZone
        For Each objTimeZoneTemp In modMain.pTimeZones
            cboTimeZones.Items.Add(objTimeZoneTemp.Name)
        Next
        cboTimeZones.Focus()
    End Sub

    Private Sub mnuExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuExit.Click
        ' The data source is saved only when it reports changes, so closing without edits does not
        ' write anything.
        If pDataSource.HasChanges Then
            pDataSource.Save()
        End If

        Me.Dispose()
    End Sub

    ''' <summary>
    ''' Finds the changed zone by reference in pTimeZones and rewrites the text of its combo entry.
    ''' The selection is saved first and restored afterwards so that the same row stays chosen.
    ''' </summary>
    Private Sub TimeZoneUpdated(ByVal sender As Object, ByVal e As TimeZoneEventArgs)
        Dim intTimeZoneSelected As Integer
        intTimeZoneSelected = cboTimeZones.SelectedIndex

        Dim intIterator As Integer
        For intIterator = 0 To pTimeZones.Count - 1
            If pTimeZones(intIterator) Is e.TimeZone Then
                ' Add 1 for 'Select Timezone'
                cboTimeZones.Items(intIterator + 1) = e.TimeZone.Name

                Exit For
            End If
        Next

        cboTimeZones.SelectedIndex = intTimeZoneSelected
    End Sub

    ''' <summary>
    ''' Finds the deleted zone by reference in pTimeZones and removes its combo entry, then restores
    ''' the previous selection.
    ''' </summary>
    Private Sub TimeZoneDeleted(ByVal sender As Object, ByVal e As TimeZoneEventArgs)
        Dim intTimeZoneSelected As Integer
        intTimeZoneSelected = cboTimeZones.SelectedIndex

        Dim intIterator As Integer
        For intIterator = 0 To pTimeZones.Count - 1
            If pTimeZones(intIterator) Is e.TimeZone Then
                ' Add 1 for 'Select Timezone'
                cboTimeZones.Items.RemoveAt(intIterator + 1)
                Exit For
            End If
        Next

        ' The old index can now be past the end. For example, with three zones there are four
        ' items; deleting the third while index 3 is selected leaves three items, so the index is
        ' clamped to 2.
        If intTimeZoneSelected > cboTimeZones.Items.Count - 1 Then
            intTimeZoneSelected = cboTimeZones.Items.Count - 1
        End If

        cboTimeZones.SelectedIndex = intTimeZoneSelected
    End Sub

    ''' <summary>
    ''' Appends at the end of the list, so the index mapping holds only while the new zone is also
    ''' last in pTimeZones.
    ''' </summary>
    Private Sub TimeZoneAdded(ByVal sender As Object, ByVal e As TimeZoneEventArgs)
        cboTimeZones.Items.Add(e.TimeZone.Name)
    End Sub

    ''' <summary>
    ''' Splits of the current run, shown in the grid. A fresh start or a reset replaces the whole
    ''' list.
    ''' </summary>
    Private objSplitsTemp As New SplitsBase
    Private Property SplitsTemp() As SplitsBase
        Get
            Return objSplitsTemp
        End Get
        Set(ByVal Value As SplitsBase)
            objSplitsTemp = Value
        End Set
    End Property

    ''' <summary>
    ''' Zone that received a Time on the last Stop, or Nothing when no zone was selected.
    ''' </summary>
    Private objTimeZoneLastClocked As TimeZone
    Private Property TimeZoneLastClocked() As TimeZone
        Get
            Return objTimeZoneLastClocked
        End Get
        Set(ByVal Value As TimeZone)
            objTimeZoneLastClocked = Value
        End Set
    End Property

    Private Sub mnuStart_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuStart.Click
        If pLicense.IsLicensed = False Then
            MsgBox("Please note:" & vbCrLf _
                    & "Unlicensed version is not aware of anything beyond 10 seconds :-)")
            ' The closed box leaves the keys with no window: the form hands them back to its control.
            Focus()
        End If

        ' Resume or Start
        If pClock.TimeElapsed <> New DateTime Then
            ' A non-default elapsed time means the clock was stopped rather than reset, so the run
            ' resumes and keeps its splits.
            pClock.ContinueClock()

            If TimeZoneLastClocked IsNot Nothing Then
                ' Removes the Time stored by the last Stop, because the next Stop records the
                ' whole continued run again with every split. Without this, the zone would hold
                ' both the partial run and the full run.
                TimeZoneLastClocked.Times.RemoveAt(TimeZoneLastClocked.Times.Count - 1)
            End If
        Else
            ' A fresh run has not yet been stored anywhere, so there is nothing to remove on a
            ' later resume.
            TimeZoneLastClocked = Nothing

            pClock.StartClock()
            SplitsTemp = New SplitsBase
            dgrSplits.DataSource = SplitsTemp
        End If

        mnuStart.Enabled = False
        mnuReset.Enabled = False
        mnuStop.Enabled = True
        mnuSplit.Enabled = True
        mnuMostLikely.Text = mnuStop.Text

        ' 67 ms gives about 15 label refreshes per second.
        tmrUpdateTime.Interval = 67
        tmrUpdateTime.Enabled = True
    End Sub

    Private Sub tmrUpdateTime_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tmrUpdateTime.Tick
        lblTime.Text = pClock.TimeElapsedString
    End Sub

    Private Sub mnuStop_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuStop.Click
        Dim objTimeZone As TimeZone
        Dim objTimeVT As Time
        Dim objSplitVT As Split
        Dim objSplit As SplitBase
        Dim dtNow As DateTime

        ' The clock is stopped first so that the label, the final split and the stored Time all
        ' read the same frozen elapsed value. dtNow is then taken as the date clocked.
        pClock.StopClock()
        dtNow = Now
        tmrUpdateTime.Enabled = False
        mnuStart.Enabled = True
        mnuReset.Enabled = True
        mnuStop.Enabled = False
        mnuSplit.Enabled = False
        mnuMostLikely.Text = mnuStart.Text

        lblTime.Text = pClock.TimeElapsedString

        ' Every Stop adds a final split at the stop reading, so a run with no Split presses still
        ' stores one split.
        AddSplit()

        ' Index 0 is the placeholder, so a run is stored only for a real zone.
        If cboTimeZones.SelectedIndex > 0 Then
            objTimeZone = pTimeZones(cboTimeZones.SelectedIndex - 1)
            objTimeVT = New Time
            objTimeVT.DateClocked = dtNow
            objTimeVT.TimeElapsed = pClock.TimeElapsed

            objTimeZone.Times.Add(objTimeVT)

            For Each objSplit In SplitsTemp
                ' Each split is copied into a new Split owned by the Time's own list. Later
                ' resets, which replace SplitsTemp, therefore leave stored runs unchanged.
                objSplitVT = New Split(objTimeVT.Splits)
                objSplitVT.Number = objSplit.Number
                objSplitVT.TimeElapsed = objSplit.TimeElapsed

                objTimeVT.Splits.Add(objSplitVT)
            Next
        End If

        ' objTimeZone is never assigned when the placeholder is selected, so this clears the
        ' remembered zone in that case.
        TimeZoneLastClocked = objTimeZone
    End Sub

    Private Sub mnuReset_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuReset.Click
        pClock.ResetClock()
        lblTime.Text = pClock.TimeElapsedString
        mnuMostLikely.Text = mnuStart.Text

        ' A new list is bound so that the grid empties together with the clock.
        SplitsTemp = New SplitsBase
        dgrSplits.DataSource = SplitsTemp
    End Sub

    Private Sub mnuSplit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuSplit.Click
        AddSplit()
    End Sub

    Public Sub AddSplit()
        Dim objSplit As New SplitBase(SplitsTemp)
        ' Numbers count up from 1 while rows are inserted at the top. For example, with splits 2
        ' and 1 shown, the next split is numbered 3 and becomes the first row.
        objSplit.Number = SplitsTemp.Count + 1
        objSplit.TimeElapsed = pClock.TimeElapsed

        ' Insert (rather than add) into objects
        SplitsTemp.Insert(0, objSplit)
        ' Clearing the binding and binding again forces the grid to rebuild its rows from the
        ' changed list.
        dgrSplits.DataSource = Nothing
        dgrSplits.DataSource = SplitsTemp
    End Sub

    ''' <summary>
    ''' Runs whichever command the item's caption currently matches. Start and Stop set this
    ''' caption, so in practice it toggles between them.
    ''' </summary>
    Private Sub mnuMostLikely_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuMostLikely.Click
        Dim strMenuItem As String

        strMenuItem = mnuMostLikely.Text

        If strMenuItem = mnuStart.Text Then
            mnuStart_Click(sender, e)
        ElseIf strMenuItem = mnuReset.Text Then
            mnuReset_Click(sender, e)
        ElseIf strMenuItem = mnuStop.Text Then
            mnuStop_Click(sender, e)
        ElseIf strMenuItem = mnuSplit.Text Then
            mnuSplit_Click(sender, e)
        End If
    End Sub

    Private Sub mnuTimeZoneAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuTimeZoneAdd.Click
        ShowTimeZone(Nothing)
    End Sub

    Private intGrid1LastRow As Integer = -1
    Private Property Grid1LastRow() As Integer
        Get
            Return intGrid1LastRow
        End Get
        Set(ByVal Value As Integer)
            intGrid1LastRow = Value
        End Set
    End Property
    ''' <summary>
    ''' The recorded row is the current row as of the previous key. Up while that row is 0 moves
    ''' focus back to the combo box, and Down while the current row still equals it does the same.
    ''' </summary>
    Private Sub dgrSplits_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles dgrSplits.KeyDown
        If e.KeyCode = Keys.F3 Then
            SmartKeyPressed(e.KeyCode)
        Else
            If e.KeyCode = Keys.Up And Grid1LastRow = 0 Then
                cboTimeZones.Focus()
            ElseIf e.KeyCode = Keys.Down And dgrSplits.CurrentCell.RowNumber = Grid1LastRow Then
                cboTimeZones.Focus()
            End If

            Me.Grid1LastRow = dgrSplits.CurrentCell.RowNumber
        End If
    End Sub

    Private Sub frmMain_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles cboTimeZones.KeyDown, Me.KeyDown
        If e.KeyCode = Keys.F3 Then
            SmartKeyPressed(e.KeyCode)
        End If
    End Sub

    Private Sub frmMain_MenuComplete(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.MenuComplete
        ' Raised as a command of frmMain's menu is chosen: the keys come back to the control that had them.
        Focus()
    End Sub

    ''' <summary>
    ''' F3 takes a split while the clock runs and resets when it is stopped, so one key covers both.
    ''' </summary>
    Private Sub SmartKeyPressed(ByVal KeyCode As System.Windows.Forms.Keys)
        If KeyCode = Keys.F3 Then
            If pClock.ClockTicking Then
                mnuSplit_Click(Me, New EventArgs)
            Else
                mnuReset_Click(Me, New EventArgs)
            End If
        End If
    End Sub

    Private Sub cboTimeZones_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboTimeZones.SelectedIndexChanged
        ' Show and Graph are available only for a real zone, which keeps SelectedIndex - 1 in
        ' their handlers at 0 or above.
        mnuTimeZoneShow.Enabled = (cboTimeZones.SelectedIndex > 0)
        mnuTimeZoneGraph.Enabled = mnuTimeZoneShow.Enabled
    End Sub

    Private Sub mnuTimeZoneShow_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuTimeZoneShow.Click
        ' Combo index minus one is the zone's position in pTimeZones.
        ShowTimeZone(pTimeZones(cboTimeZones.SelectedIndex - 1))
    End Sub

    Private Sub mnuUserGuide_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuUserGuide.Click
        ShowHelp(frmHelp.HelpItem.UserGuide)
    End Sub

    Private Sub mnuAbout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAbout.Click
        ShowHelp(frmHelp.HelpItem.About)
    End Sub

    Private Sub mnuRegistration_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuRegistration.Click
        ShowRegistration()
    End Sub

    Private Sub mnuTimeZoneGraph_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuTimeZoneGraph.Click
        ShowTimeZoneGraph(pTimeZones(cboTimeZones.SelectedIndex - 1))
    End Sub

End Class
End Namespace
