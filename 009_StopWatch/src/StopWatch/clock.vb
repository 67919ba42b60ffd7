' Measures elapsed time across repeated start, stop and continue cycles, using the high-resolution
' Stopwatch timestamp converted into DateTime ticks. Each DateTime here is used only for its
' Ticks, so LastTimeElapsed holds the total from earlier runs. StartClock begins from zero,
' StopClock records the end, and ContinueClock adds the last run to the total before restarting.
' TimeElapsed adds the current or last run to that total.
Imports SPLibC
Imports SPLibV

Namespace StopWatch
Public Class Clock
	'class level variables
	Private dteLastTimeElapsed As DateTime
	Private dteDateStarted As DateTime
	Private dteDateEnded As DateTime
	Private bolClockTicking As Boolean

	Public Sub New()

	End Sub

	'methods
	Public Sub StartClock()
		' Nothing gives the default DateTime at tick 0, so the total restarts at zero.
		LastTimeElapsed = Nothing
		DateStarted = New DateTime(CurrentTickCount)
		ClockTicking = True
	End Sub

	Public Sub ContinueClock()
		' Expects StopClock to have run first: with a start of 100 and an end of 400, it adds 300
		' ticks.
		LastTimeElapsed = LastTimeElapsed.AddTicks(DateEnded.Ticks - DateStarted.Ticks)
		DateStarted = New DateTime(CurrentTickCount)
		ClockTicking = True
	End Sub

	Public Sub ResetClock()
		LastTimeElapsed = Nothing
		DateStarted = Nothing
		DateEnded = Nothing

		ClockTicking = False
	End Sub

	Public Sub StopClock()
		DateEnded = New DateTime(CurrentTickCount)
		ClockTicking = False
	End Sub

	'properties
	Public Property DateStarted() As DateTime
		Get
			Return dteDateStarted
		End Get

		Set(ByVal Value As DateTime)
			dteDateStarted = Value
		End Set
	End Property

	Public Property LastTimeElapsed() As DateTime
		Get
			Return dteLastTimeElapsed
		End Get

		Set(ByVal Value As DateTime)
			dteLastTimeElapsed = Value
		End Set
	End Property

	Public Property DateEnded() As DateTime
		Get
			Return dteDateEnded
		End Get

		Set(ByVal Value As DateTime)
			dteDateEnded = Value
		End Set
	End Property

	Public ReadOnly Property TimeElapsed() As DateTime
		Get
			Dim Result As DateTime
			Dim Temp As DateTime

			'return time elapsed based on current time
			If ClockTicking Then
				' With a total of 300, a start of 1000 and now at 1500, the result is 1800 ticks.
				Result = New DateTime(CurrentTickCount).AddTicks(LastTimeElapsed.Ticks - DateStarted.Ticks)

				'else return time elapsed based on date-ended
			Else
				Result = DateEnded.AddTicks(LastTimeElapsed.Ticks - DateStarted.Ticks)
			End If

			'---begin trial restriction--
			If Not pLicense.IsLicensed Then
				' Temp is never assigned, so it stays at tick 0 and unlicensed results are capped
				' at ten seconds.
				If Result > Temp.AddSeconds(10) Then Result = Temp.AddSeconds(10)
			End If
			'---end trial restriction--

			Return Result
		End Get
	End Property

	Public ReadOnly Property TimeElapsedString() As String
		Get
			Return pFunctions.TimeElapsedString(TimeElapsed)
		End Get
	End Property

	Public Property ClockTicking() As Boolean
		Get
			Return bolClockTicking
		End Get

		Set(ByVal Value As Boolean)
			bolClockTicking = Value
		End Set
	End Property

	Public ReadOnly Property CurrentTickCount() As Long
		Get
			' The timestamp is in Stopwatch.Frequency units per second and is converted to 100 ns
			' DateTime ticks, so 1.5 s becomes 15,000,000 ticks.
			Dim lngStamp As Long = System.Diagnostics.Stopwatch.GetTimestamp()
			Dim lngFreq As Long = System.Diagnostics.Stopwatch.Frequency
			' Splitting the timestamp into whole seconds and a remainder keeps the multiplication
			' by TicksPerSecond from overflowing a Long.
			Return (lngStamp \ lngFreq) * TimeSpan.TicksPerSecond + (lngStamp Mod lngFreq) * TimeSpan.TicksPerSecond \ lngFreq
		End Get
	End Property

End Class
End Namespace
