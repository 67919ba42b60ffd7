' Reads the device's power state once, in the constructor, through two native calls in coredll,
' and keeps a few values as decimal strings. The first call fills status. If it returns 1, the
' main battery percent goes into b1 and the AC line status goes into ac. The second call fills
' status2, and the backup battery percent goes into b2 only when its return equals the buffer's
' marshalled size. A string whose call does not meet its test stays Nothing.
Imports System.Runtime.InteropServices
Namespace Stopwatch
Public Class Powerstatus
	<System.Runtime.InteropServices.DllImport("coredll", EntryPoint:="GetSystemPowerStatusEx", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
	Public Overloads Shared Function GetSystemPowerStatusEx(ByVal lpSystemPowerStatus As SYSTEM_POWER_STATUS_EX, ByVal fUpdate As [Boolean]) As UInt32
	End Function
	<System.Runtime.InteropServices.DllImport("coredll", EntryPoint:="GetSystemPowerStatusEx2", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
	Public Overloads Shared Function GetSystemPowerStatusEx2(ByVal lpSystemPowerStatus As SYSTEM_POWER_STATUS_EX2, ByVal dwLen As UInt32, ByVal fUpdate As [Boolean]) As UInt32
	End Function

	''' <summary>
	''' Both buffers are created when the instance is created, so they exist before the constructor
	''' passes them to the native calls.
	''' </summary>
	Public status As New SYSTEM_POWER_STATUS_EX()
	Public status2 As New SYSTEM_POWER_STATUS_EX2()
	Public ac As String
	Public b1 As String
	Public b2 As String
	''' <summary>
	''' Sequential layout keeps the fields in declared order, so each native value lands in the
	''' field declared at its position; a class passed ByVal is marshalled as a pointer to these
	''' fields.
	''' </summary>
	<StructLayout(LayoutKind.Sequential)> _
	Public Class SYSTEM_POWER_STATUS_EX
	Public ACLineStatus As [Byte]
	Public BatteryFlag As [Byte]
	Public BatteryLifePercent As [Byte]
	Public Reserved1 As [Byte]
	Public BatteryLifeTime As UInt32
	Public BatteryFullLifeTime As UInt32
	Public Reserved2 As [Byte]
	Public BackupBatteryFlag As [Byte]
	Public BackupBatteryLifePercent As [Byte]
	Public Reserved3 As [Byte]
	Public BackupBatteryLifeTime As UInt32
	Public BackupBatteryFullLifeTime As UInt32
	End Class
	<StructLayout(LayoutKind.Sequential)> _
	Public Class SYSTEM_POWER_STATUS_EX2
	Public ACLineStatus As [Byte]
	Public BatteryFlag As [Byte]
	Public BatteryLifePercent As [Byte]
	Public Reserved1 As [Byte]
	Public BatteryLifeTime As UInt32
	Public BatteryFullLifeTime As UInt32
	Public Reserved2 As [Byte]
	Public BackupBatteryFlag As [Byte]
	Public BackupBatteryLifePercent As [Byte]
	Public Reserved3 As [Byte]
	Public BackupBatteryLifeTime As UInt32
	Public BackupBatteryFullLifeTime As UInt32
	Public BatteryVoltage As UInt32
	Public BatteryCurrent As UInt32
	Public BatteryAverageCurrent As UInt32
	Public BatteryAverageInterval As UInt32
	Public BatterymAHourConsumed As UInt32
	Public BatteryTemperature As UInt32
	Public BackupBatteryVoltage As UInt32
	Public BatteryChemistry As [Byte]
	End Class

	Public Sub New()
		Me.New("")
	End Sub 'New
	Public Sub New(ByVal description As String)
		If Convert.ToInt32(GetSystemPowerStatusEx(status, False)) = 1 Then
			b1 = [String].Format("{0}", status.BatteryLifePercent)
			ac = [String].Format("{0}", status.ACLineStatus)
		End If
		' The same Marshal.SizeOf(status2) value is both the length argument and the success test,
		' so the two always agree.
		If Convert.ToInt32(GetSystemPowerStatusEx2(status2, Convert.ToUInt32(Marshal.SizeOf(status2)), False)) = Marshal.SizeOf(status2) Then
			b2 = [String].Format("{0}", status2.BackupBatteryLifePercent)
		End If
	End Sub 'New
End Class
End Namespace
