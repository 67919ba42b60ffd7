Option Strict On
Option Explicit On 

Namespace StopWatch
Public Class frmTimeZoneChart
    Dim objTimeZone As StopWatch.TimeZone
    ''' <summary>
    ''' Replaced by a new chart on each ShowChart call, so chart settings made before that call do
    ''' not carry over.
    ''' </summary>
    Private objChart As New StopWatch.SWChart

    Private Enum enmMeasureLine
        MeasureLine1
        MeasureLine2
    End Enum
    Dim intMeasureLine As enmMeasureLine

    Private Enum MeasureLineDirection
        Up
        Down
    End Enum

    Public Property TimeZone() As StopWatch.TimeZone
        Get
            TimeZone = objTimeZone
        End Get
        Set(ByVal Value As StopWatch.TimeZone)
            objTimeZone = Value
        End Set
    End Property

    ''' <summary>
    ''' TimeZone must be assigned before this is called, because its Times and AverageTimeElapsed
    ''' are read here; painting happens later through RepaintChart.
    ''' </summary>
    Public Sub ShowChart()
        Dim intIndex As Integer

        ' A new chart each call discards the measure lines placed before.
        objChart = New StopWatch.SWChart

        objChart.ChartArea = New Size(Me.pnlChart.Width, Me.pnlChart.Height)

        ' Times are walked from the last index down to 0, so the last time is added to the chart
        ' first.
        For intIndex = Me.TimeZone.Times.Count - 1 To 0 Step -1
            Me.objChart.AddSerie(Me.TimeZone.Times(intIndex).GetSplitsAsArray)
        Next

        ' With no times the average is left at the new chart's default.
        If (Me.TimeZone.Times.Count > 0) Then
            ' The average is given in ticks, the same unit that the Enter and move logic scale by
            ' VerticalUnit.
            Me.objChart.SerieAvgValue = Me.TimeZone.AverageTimeElapsed.Ticks
        End If

        Me.intMeasureLine = enmMeasureLine.MeasureLine1

        Me.RepaintChart()
    End Sub

    Private Sub frmTimeZoneChart_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The soft key runs Back only while its text equals mnuBack's text.
        Me.mnuMostLikely.Text = Me.mnuBack.Text

    End Sub

    ''' <summary>
    ''' Only the Back case is handled; any other text on this key does nothing.
    ''' </summary>
    Private Sub mnuMostLikely_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuMostLikely.Click
        Select Case Me.mnuMostLikely.Text
            Case Me.mnuBack.Text
                Call Me.mnuBack_Click(sender, e)
        End Select
    End Sub

    Private Sub mnuBack_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuBack.Click
        Me.Hide()
    End Sub

    Private Sub mnuReset_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuReset.Click
        Me.objChart.MeasureLine1At = -1
        Me.objChart.MeasureLine2At = -1
        Me.intMeasureLine = enmMeasureLine.MeasureLine1
        Me.RepaintChart()
    End Sub

    Private Sub frmTimeZoneChart_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown

        Select Case e.KeyCode
            Case System.Windows.Forms.Keys.Up
                Call Me.MoveMeasureLine(MeasureLineDirection.Up)

            Case System.Windows.Forms.Keys.Down
                Call Me.MoveMeasureLine(MeasureLineDirection.Down)

            Case System.Windows.Forms.Keys.Enter
                If (Me.objChart.MeasureLine1At = -1) Then
                    Me.objChart.MeasureLine1At = CLng(Fix(Me.objChart.SerieAvgValue * Me.objChart.VerticalUnit) + 1)
                    Me.intMeasureLine = enmMeasureLine.MeasureLine1

                ElseIf (Me.intMeasureLine = enmMeasureLine.MeasureLine1) Then
                    If (Me.objChart.MeasureLine1At < 0) Then Me.objChart.MeasureLine1At = 0
                    Me.objChart.MeasureLine2At = Me.objChart.MeasureLine1At

                    Me.intMeasureLine = enmMeasureLine.MeasureLine2

                Else
                    Me.objChart.MeasureLine1At = Me.objChart.MeasureLine2At
                    Me.intMeasureLine = enmMeasureLine.MeasureLine2
                End If

                Me.RepaintChart()

        End Select

        ' Every key is marked handled, including keys with no case above.
        e.Handled = True

        ' Set after the move, so the first press steps by 1 and auto-repeated presses step by 5
        ' until KeyUp clears it. Enter also sets it.
        bolAccelerator = True
    End Sub

    Private bolAccelerator As Boolean

    ''' <summary>
    ''' The step is +1 or -1, or five times that while keys auto-repeat, and it is applied to the
    ''' active line before the panel is redrawn.
    ''' </summary>
    Private Sub MoveMeasureLine(ByVal Direction As MeasureLineDirection)
        Dim intValue As Integer
        Dim intCurrentMeasureLine As Integer
        Dim intNewMeasureLine As Integer
        If (Direction = MeasureLineDirection.Up) Then
            intValue = 1
        ElseIf (Direction = MeasureLineDirection.Down) Then
            intValue = -1
        End If

        If (Me.bolAccelerator) Then
            intValue *= 5
        End If

        If (Me.intMeasureLine = enmMeasureLine.MeasureLine1) Then
            intCurrentMeasureLine = CInt(Me.objChart.MeasureLine1At)
        Else
            intCurrentMeasureLine = CInt(Me.objChart.MeasureLine2At)
        End If

        ' Moving down from 0 or below wraps to the top of the chart, and moving up at or past the
        ' top wraps to 0. A wrap ignores the step size.
        If (intCurrentMeasureLine <= 0 And (Direction = MeasureLineDirection.Down)) Then
            intNewMeasureLine = CInt(Fix(Me.objChart.SerieMaxValue * Me.objChart.VerticalUnit))

        ElseIf (intCurrentMeasureLine >= Fix(Me.objChart.SerieMaxValue * Me.objChart.VerticalUnit) And (Direction = MeasureLineDirection.Up)) Then
            intNewMeasureLine = 0

        Else
            ' The top test checks only the current value, so 98 moved up by 5 becomes 103 and
            ' wraps to 0 on the next Up.
            intNewMeasureLine = intCurrentMeasureLine + intValue
        End If

        If (Me.intMeasureLine = enmMeasureLine.MeasureLine1) Then
            Me.objChart.MeasureLine1At = intNewMeasureLine
        Else
            Me.objChart.MeasureLine2At = intNewMeasureLine
        End If


        Me.RepaintChart()
    End Sub

    Private Sub RepaintChart()
        ' Invalidate only queues the redraw, and the chart is then drawn in pnlChart_Paint.
        Me.pnlChart.Invalidate()
    End Sub

    Private Sub pnlChart_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles pnlChart.Paint
        ' A bitmap is built on every paint and disposed right after drawing.
        Dim bmp As Bitmap = Me.objChart.GetChart()
        ' The bitmap is drawn at the panel origin, and its area was sized to the panel in
        ' ShowChart.
        e.Graphics.DrawImage(bmp, 0, 0)

        bmp.Dispose()
        bmp = Nothing
    End Sub

    ''' <summary>
    ''' The About and User Guide items share this handler, which tells them apart by sender.
    ''' </summary>
    Private Sub mnuHelpItems_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAbout.Click, mnuUserGuide.Click

        If (sender Is Me.mnuAbout) Then
            Call modMain.ShowHelp(frmHelp.HelpItem.About)

        ElseIf (sender Is Me.mnuUserGuide) Then
            Call modMain.ShowHelp(frmHelp.HelpItem.UserGuide)

        End If
    End Sub

    Private Sub frmTimeZoneChart_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp
        ' Releasing any key ends acceleration, so the next arrow press steps by 1 again.
        Me.bolAccelerator = False
    End Sub
End Class
End Namespace
