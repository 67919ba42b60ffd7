Imports System.Drawing

Namespace Stopwatch
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The timer behind swatch: Start notes the performance counter, ElapsedTime gives the seconds
    ''' since then (with a fraction), Done clears it. Nested in Form1, because inside namespace
    ''' Stopwatch a bare class name Stopwatch would bind to the namespace.
    ''' </summary>
    Public Class Stopwatch
        Private Declare Function QueryPerformanceFrequency Lib "coredll.dll" (ByRef lpFrequency As Long) As Integer
        Private Declare Function QueryPerformanceCounter Lib "coredll.dll" (ByRef lpPerformanceCount As Long) As Integer
        Private startCount, frequency As Long

        Public Sub Start(ByVal name As String)
            If QueryPerformanceFrequency(frequency) = 0 Or QueryPerformanceCounter(startCount) = 0 Then Throw New StopwatchException
        End Sub

        Public Sub Done()
            frequency = 0
        End Sub

        Public ReadOnly Property ElapsedTime() As Double
            Get
                Dim count As Long
                If frequency = 0 Then Return 0
                If QueryPerformanceCounter(count) = 0 Then Throw New StopwatchException
                Return (count - startCount) / frequency
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Holds the backlight ("BKL1:") at full power (D0) through a power requirement until Release.
    ''' </summary>
    Public Class Backlight
        Private Declare Function SetPowerRequirement Lib "coredll.dll" (ByVal pvDevice As String, ByVal DeviceState As Integer, ByVal DeviceFlags As Integer, ByVal pvSystemState As IntPtr, ByVal StateFlags As Integer) As IntPtr
        Private Declare Function ReleasePowerRequirement Lib "coredll.dll" (ByVal hPowerReq As IntPtr) As Integer
        Private handle As IntPtr

        Public Sub Activate()
            If handle = IntPtr.Zero Then handle = SetPowerRequirement("BKL1:", 0, 1, IntPtr.Zero, 0)
        End Sub

        Public Sub Release()
            If handle <> IntPtr.Zero Then ReleasePowerRequirement(handle)
            handle = IntPtr.Zero
        End Sub
    End Class

    ''' <summary>
    ''' Lists the named (non-system) colours: the names dForeColour and fBackColour know.
    ''' </summary>
    Private Sub FillComboBox()
        For Each k As KnownColor In [Enum].GetValues(GetType(KnownColor))
            If Not Color.FromKnownColor(k).IsSystemColor And k <> KnownColor.Transparent Then ComboBox1.Items.Add(k.ToString())
        Next
    End Sub

    ''' <summary>
    ''' The mode name in proper case for the title ("stopwatch" gives "Stopwatch").
    ''' </summary>
    Private Function PCase(ByVal s As Object) As String
        Return StrConv(CStr(s), VbStrConv.ProperCase)
    End Function

    ''' <summary>
    ''' Layout panel: the ticked item takes the colour chosen in ComboBox1 and shows it in the
    ''' preview (Panel3 font, Panel2 background). Font and Background exclude each other.
    ''' </summary>
    Private Sub CheckBox1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckBox1.Click
        CheckBox2.Checked = False
        If ComboBox1.SelectedIndex >= 0 Then dForeColor = ComboBox1.SelectedItem : dForeColour()
    End Sub

    Private Sub CheckBox2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckBox2.Click
        CheckBox1.Checked = False
        If ComboBox1.SelectedIndex >= 0 Then fBackColor = ComboBox1.SelectedItem : fBackColour()
    End Sub
End Class
End Namespace
