' Reads the device's battery state from coredll when an instance is created. It keeps the main
' battery percentage, the AC line status and the backup battery percentage as strings in b1, ac
' and b2. The two sequential-layout classes mirror the native structures that each call fills. A
' field stays Nothing when its call does not report success.
Imports System
Imports System.Runtime.InteropServices

Public Class Powerstatus
    <StructLayout(LayoutKind.Sequential)> _
    Public Class SYSTEM_POWER_STATUS_EX
        Public ACLineStatus As Byte
        Public BatteryFlag As Byte
        Public BatteryLifePercent As Byte
        ''' <summary>
        ''' This padding byte places BatteryLifeTime at offset 4, after the four single bytes, as
        ''' the native layout expects.
        ''' </summary>
        Public Reserved1 As Byte
        Public BatteryLifeTime As UInteger
        Public BatteryFullLifeTime As UInteger
        Public Reserved2 As Byte
        Public BackupBatteryFlag As Byte
        Public BackupBatteryLifePercent As Byte
        Public Reserved3 As Byte
        Public BackupBatteryLifeTime As UInteger
        Public BackupBatteryFullLifeTime As UInteger
    End Class
    <StructLayout(LayoutKind.Sequential)> _
    Public Class SYSTEM_POWER_STATUS_EX2
        Public ACLineStatus As Byte
        Public BatteryFlag As Byte
        Public BatteryLifePercent As Byte
        Public Reserved1 As Byte
        Public BatteryLifeTime As UInteger
        Public BatteryFullLifeTime As UInteger
        Public Reserved2 As Byte
        Public BackupBatteryFlag As Byte
        Public BackupBatteryLifePercent As Byte
        Public Reserved3 As Byte
        Public BackupBatteryLifeTime As UInteger
        Public BackupBatteryFullLifeTime As UInteger
        Public BatteryVoltage As UInteger
        Public BatteryCurrent As UInteger
        Public BatteryAverageCurrent As UInteger
        Public BatteryAverageInterval As UInteger
        Public BatterymAHourConsumed As UInteger
        Public BatteryTemperature As UInteger
        Public BackupBatteryVoltage As UInteger
        Public BatteryChemistry As Byte
    End Class
    Public Declare Function GetSystemPowerStatusEx Lib "coredll" (ByVal lpSystemPowerStatus As SYSTEM_POWER_STATUS_EX, ByVal fUpdate As Boolean) As UInteger
    Public Declare Function GetSystemPowerStatusEx2 Lib "coredll" (ByVal lpSystemPowerStatus As SYSTEM_POWER_STATUS_EX2, ByVal dwLen As UInteger, ByVal fUpdate As Boolean) As UInteger

    '********************************************************************************************
    ' Uses GetSystemPowerStatusEx and GetSystemPowerStatusEx2 to update two structures to
    ' reflect the current power state of a device.
    '********************************************************************************************

    Public status As New SYSTEM_POWER_STATUS_EX
    Public status2 As New SYSTEM_POWER_STATUS_EX2
    Public ac, b1, b2 As String
#Region "Constructors"
    Sub New()
        Me.New("")
    End Sub
    Sub New(ByVal description As String)

        Dim success As UInteger

        ' Get the Power Status first... then parse the returned values.
        success = GetSystemPowerStatusEx(status, False)
        ' GetSystemPowerStatusEx returns nonzero on success. Here only the value 1 is taken as
        ' success.
        If (Convert.ToInt32(success) = 1) Then

            b1 = String.Format("{0}", status.BatteryLifePercent)
            ac = String.Format("{0}", status.ACLineStatus)

        End If

        ' The buffer size is passed so the native call knows how many bytes it may fill.
        success = GetSystemPowerStatusEx2(status2, Convert.ToUInt32(Marshal.SizeOf(status2)), False)
        ' GetSystemPowerStatusEx2 returns the number of bytes it copied, so a result equal to the
        ' structure size means the whole structure was filled.
        If (Convert.ToInt32(success) = Marshal.SizeOf(status2)) Then
            b2 = String.Format("{0}", status2.BackupBatteryLifePercent)
        End If

    End Sub
#End Region
End Class
