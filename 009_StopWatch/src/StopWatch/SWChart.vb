' Draws a bar chart of stopwatch series onto a Graphics surface or into a fresh bitmap. Each
' series added through AddSerie becomes one stacked bar whose segments run between consecutive
' tick values. Its last value feeds the minimum and maximum reference lines. Paint scales ticks to
' pixels through VerticalUnit, draws the axes, bars and labelled reference lines, and then draws
' up to two measure lines. Measure line positions are given in pixels above the plot bottom and
' converted back to ticks for their labels.
Namespace StopWatch
Public Class SWChart
    ''' <summary>
    ''' This is the bitmap size used by GetChart, and it is the bound used to clamp the measure line
    ''' positions.
    ''' </summary>
    Public ChartArea As New Size(176, 180)
    Public PlotAreaMarginRight As Integer = 1
    ''' <summary>
    ''' The wide left margin is where the right-aligned time labels for the reference and measure
    ''' lines are drawn.
    ''' </summary>
    Public PlotAreaMarginLeft As Integer = 51
    Public PlotAreaMarginTop As Integer = 4
    Public PlotAreaMarginBottom As Integer = 1
    ''' <summary>
    ''' Paint overwrites both BarWidth and BarMargin whenever series exist, so the values set here
    ''' act only as the first margin; later paints reuse the recomputed values.
    ''' </summary>
    Public BarWidth As Integer = 10
    Public BarMargin As Integer = 2
    Public Bar1Color As Color = Color.FromArgb(136, 170, 135)
    Public Bar2Color As Color = Color.FromArgb(245, 225, 92)
    Public ChartBackgroundColor As Color = Color.White
    Public PlotBackgroundColor As Color = Color.WhiteSmoke
    Public AxisColor As Color = Color.Black
    Public FixedLinesColor As Color = Color.Black
    Public FixedLinesLabelColor As Color = Color.Black
    Public MeasureLine1Color As Color = Color.FromArgb(136, 0, 0)
    Public MeasureLine1LabelColor As Color = Color.White
    Public MeasureLine1LabelBackgroundColor As Color = Color.FromArgb(136, 0, 0)
    Public MeasureLine2Color As Color = Color.FromArgb(187, 0, 0)
    Public MeasureLine2LabelColor As Color = Color.White
    Public MeasureLine2LabelBackgroundColor As Color = Color.FromArgb(187, 0, 0)
    Public LabelFont As New Font("Nina", 8, FontStyle.Regular)
    ''' <summary>
    ''' A value of -1 means unset. AddSerie replaces it with the first series total it sees.
    ''' </summary>
    Public SerieMinValue As Long = -1
    Public SerieMaxValue As Long = -1
    ''' <summary>
    ''' AddSerie does not touch this value. Paint draws its line at whatever value a caller
    ''' assigned.
    ''' </summary>
    Public SerieAvgValue As Long = -1
    ''' <summary>
    ''' This is a pixel offset above the plot bottom. Negative input is stored as -1, which hides
    ''' the line, and values above ChartArea.Height are capped at that height.
    ''' </summary>
    Public Property MeasureLine1At() As Long
        Get
            Return lngMeasureLine1At
        End Get
        Set(ByVal Value As Long)
            If Value < 0 Then
                lngMeasureLine1At = -1
            ElseIf Value > ChartArea.Height Then
                lngMeasureLine1At = ChartArea.Height
            Else
                lngMeasureLine1At = Value
            End If
        End Set
    End Property
    Public Property MeasureLine2At() As Long
        Get
            Return lngMeasureLine2At
        End Get
        Set(ByVal Value As Long)
            If Value < 0 Then
                lngMeasureLine2At = -1
            ElseIf Value > ChartArea.Height Then
                lngMeasureLine2At = ChartArea.Height
            Else
                lngMeasureLine2At = Value
            End If
        End Set
    End Property
    Private lngMeasureLine1At As Long = -1
    Private lngMeasureLine2At As Long = -1
    Public ReadOnly Property SerieCount() As Integer
        Get
            ' Length throws while arrSeries is still Nothing, so 0 is returned before the first
            ' AddSerie call.
            Try
                Return arrSeries.Length
            Catch
                Return 0
            End Try
        End Get
    End Property
    ''' <summary>
    ''' This holds the pixels per tick, computed by the most recent Paint call, so it is not
    ''' meaningful before the first paint.
    ''' </summary>
    Public ReadOnly Property VerticalUnit() As Double
        Get
            Return dblVerticalUnit
        End Get
    End Property
    Private dblVerticalUnit As Double
    Private arrSeries As Long()()
    Private intSerieCount As Integer
    Public Sub AddSerie(ByVal DataSerie As Long())
        ' ReDim takes an upper bound, so the array grows by one slot. SerieCount is read again on
        ' the next line, so it points to the new last slot; on the first call the array gets
        ' length 1 and the series is stored at index 0.
        ReDim Preserve arrSeries(SerieCount)
        arrSeries(SerieCount - 1) = DataSerie
        ' Only the final element, the series total, affects SerieMinValue and SerieMaxValue. An
        ' empty array throws here.
        Dim tValue As Long = DataSerie(DataSerie.Length - 1)
        If tValue < SerieMinValue Or SerieMinValue = -1 Then
            SerieMinValue = tValue
        End If
        If tValue > SerieMaxValue Or SerieMaxValue = -1 Then
            SerieMaxValue = tValue
        End If
    End Sub
    Public Function GetChart() As Bitmap
        ' The caller owns the returned bitmap. The Graphics object is released once painting
        ' finishes.
        Dim bmpChart As New Bitmap(ChartArea.Width, ChartArea.Height)
        Dim tGraphics As Graphics = Graphics.FromImage(bmpChart)
        Paint(tGraphics)
        tGraphics.Dispose()
        Return bmpChart
    End Function
    Public Sub Paint(ByVal g As Graphics)
        Dim tHeight As Integer
        ' The plot size is clamped to at least 1 pixel so that tiny chart areas still give
        ' positive dimensions. With the defaults it is 176-51-1 = 124 wide and 180-4-1 = 175 high.
        Dim tPaintWidth As Integer = ChartArea.Width - PlotAreaMarginLeft - PlotAreaMarginRight
        If tPaintWidth < 1 Then
            tPaintWidth = 1
        End If
        Dim tPaintHeight = ChartArea.Height - PlotAreaMarginTop - PlotAreaMarginBottom
        If tPaintHeight < 1 Then
            tPaintHeight = 1
        End If
        Dim tLeft As Integer = PlotAreaMarginLeft
        Dim tRight As Integer = tLeft + tPaintWidth
        Dim tTop As Integer = PlotAreaMarginTop
        tHeight = tTop + tPaintHeight
        ' The tallest total maps to the full plot height; for example, 175 px over 3,500,000 ticks
        ' gives 0.00005 px per tick.
        dblVerticalUnit = tPaintHeight / SerieMaxValue
        g.Clear(ChartBackgroundColor)
        Using tAxisPen As New Pen(AxisColor)
            g.DrawLine(tAxisPen, tLeft, tHeight, tRight, tHeight)
            g.DrawLine(tAxisPen, tLeft, tTop, tLeft, tHeight)
        End Using
        If SerieCount > 0 Then
            ' The width left after one leading margin is shared between the bars. With a width of
            ' 124 and 4 series, Fix(122/4) = 30, minus a margin of 2, gives 28 px bars.
            BarWidth = Fix((tPaintWidth - BarMargin) / SerieCount)
            BarWidth -= BarMargin
            Dim tCount As Integer = SerieCount
            ' When bars would be narrower than 1 px, they switch to 2 px wide with a 1 px gap, and
            ' only as many series as fit are drawn, counting from the first. With a width of 124
            ' that is Fix(123/3) = 41.
            If BarWidth < 1 Then
                BarWidth = 2
                BarMargin = 1
                tCount = Fix((tPaintWidth - BarMargin) / (BarWidth + BarMargin))
            End If
            For SerieIndex As Integer = 0 To tCount - 1
                Dim arrSerie As Long() = arrSeries(SerieIndex)
                ' The extra 1 keeps the first bar clear of the vertical axis line. Each following
                ' bar is shifted by one bar width plus one margin.
                Dim tX As Integer = tLeft + 1 + BarMargin + (BarMargin + BarWidth) * SerieIndex
                Dim tY As Double = tTop + tPaintHeight
                Dim tColor As Color
                Dim tPreviousValue As Long
                For Index As Integer = 0 To arrSerie.Length - 1
                    ' Segments alternate between the two bar colours so that neighbouring splits
                    ' stay distinguishable.
                    If Index Mod 2 = 0 Then
                        tColor = Bar1Color
                    Else
                        tColor = Bar2Color
                    End If

                    ' Each element is treated as a running total, so a segment spans from the
                    ' previous value (0 for the first element) up to its own value.
                    If Index > 0 Then
                        tPreviousValue = arrSerie(Index - 1)
                    Else
                        tPreviousValue = 0
                    End If

                    Using tBrush As New SolidBrush(tColor)
                        ' Both ends are truncated to whole pixels before they are subtracted, so
                        ' stacked segments meet without gaps or overlap.
                        g.FillRectangle(tBrush, tX, CInt(tY - Fix(arrSerie(Index) * VerticalUnit)), BarWidth, CInt(Fix(arrSerie(Index) * VerticalUnit) - Fix(tPreviousValue * VerticalUnit)))
                    End Using
                Next
            Next

            Dim tFixedPen As New Pen(FixedLinesColor)
            Dim tFixedBrush As New SolidBrush(FixedLinesLabelColor)
            ' The minimum, maximum and average lines use the same mapping from ticks to y
            ' positions as the bar tops.
            g.DrawLine(tFixedPen, tLeft, CInt(Fix((tTop + tPaintHeight) - (SerieMinValue * VerticalUnit))), tLeft + tPaintWidth, CInt(Fix((tTop + tPaintHeight) - (SerieMinValue * VerticalUnit))))
            Dim tTimeString As String = GetTimeString(SerieMinValue)
            Dim tStringSize As SizeF = g.MeasureString(tTimeString, LabelFont)
            ' Each label ends at the left axis and is vertically centred on its line, shifted down
            ' by 1 pixel.
            g.DrawString(tTimeString, LabelFont, tFixedBrush, tLeft - tStringSize.Width, Fix((tTop + tPaintHeight) - (SerieMinValue * VerticalUnit)) - (tStringSize.Height / 2) + 1)

            g.DrawLine(tFixedPen, tLeft, CInt(Fix((tTop + tPaintHeight) - (SerieMaxValue * VerticalUnit))), tLeft + tPaintWidth, CInt(Fix((tTop + tPaintHeight) - (SerieMaxValue * VerticalUnit))))
            tTimeString = GetTimeString(SerieMaxValue)
            tStringSize = g.MeasureString(tTimeString, LabelFont)
            g.DrawString(tTimeString, LabelFont, tFixedBrush, tLeft - tStringSize.Width, Fix((tTop + tPaintHeight) - (SerieMaxValue * VerticalUnit)) - (tStringSize.Height / 2) + 1)

            g.DrawLine(tFixedPen, tLeft, CInt(Fix((tTop + tPaintHeight) - (SerieAvgValue * VerticalUnit))), tLeft + tPaintWidth, CInt(Fix((tTop + tPaintHeight) - (SerieAvgValue * VerticalUnit))))
            tTimeString = GetTimeString(SerieAvgValue)
            tStringSize = g.MeasureString(tTimeString, LabelFont)
            g.DrawString(tTimeString, LabelFont, tFixedBrush, tLeft - tStringSize.Width, Fix((tTop + tPaintHeight) - (SerieAvgValue * VerticalUnit)) - (tStringSize.Height / 2) + 1)
            tFixedPen.Dispose()
            tFixedBrush.Dispose()

            ' A filled background strip across the left margin keeps the label readable over the
            ' fixed-line labels.
            If MeasureLine1At >= 0 Then
                ' Pixels are divided by VerticalUnit to turn the offset back into ticks. The
                ' Double result is converted to Long for GetTimeString.
                tTimeString = GetTimeString(MeasureLine1At / VerticalUnit)
                tStringSize = g.MeasureString(tTimeString, LabelFont)
                Using tBackBrush As New SolidBrush(MeasureLine1LabelBackgroundColor), tLinePen As New Pen(MeasureLine1Color), tTextBrush As New SolidBrush(MeasureLine1LabelColor)
                    g.FillRectangle(tBackBrush, 0, Fix((tTop + tPaintHeight) - MeasureLine1At) - (tStringSize.Height / 2) + 1, tLeft, tStringSize.Height)
                    g.DrawLine(tLinePen, tLeft, Fix((tTop + tPaintHeight) - MeasureLine1At), tLeft + tPaintWidth, Fix((tTop + tPaintHeight) - MeasureLine1At))
                    g.DrawString(tTimeString, LabelFont, tTextBrush, tLeft - tStringSize.Width, Fix((tTop + tPaintHeight) - MeasureLine1At) - (tStringSize.Height / 2) + 1)
                End Using
            End If
            If MeasureLine2At >= 0 Then
                tTimeString = GetTimeString(Math.Abs(MeasureLine2At - MeasureLine1At) / VerticalUnit)
                tStringSize = g.MeasureString(tTimeString, LabelFont)
                Using tBackBrush As New SolidBrush(MeasureLine2LabelBackgroundColor), tLinePen As New Pen(MeasureLine2Color), tTextBrush As New SolidBrush(MeasureLine2LabelColor)
                    g.FillRectangle(tBackBrush, 0, Fix((tTop + tPaintHeight) - MeasureLine2At) - (tStringSize.Height / 2) + 1, tLeft, tStringSize.Height)
                    g.DrawLine(tLinePen, tLeft, Fix((tTop + tPaintHeight) - MeasureLine2At), tLeft + tPaintWidth, Fix((tTop + tPaintHeight) - MeasureLine2At))
                    g.DrawString(tTimeString, LabelFont, tTextBrush, tLeft - tStringSize.Width, Fix((tTop + tPaintHeight) - MeasureLine2At) - (tStringSize.Height / 2) + 1)
                End Using
            End If
        End If
    End Sub
    Public Function GetTimeString(ByVal Ticks As Long) As String
        ' Ticks become a Date value so that the shared elapsed-time formatter can render them.
        Return pFunctions.TimeElapsedString(New Date(Ticks))
    End Function
End Class
End Namespace
