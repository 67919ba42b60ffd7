Imports System.IO
Imports Xunit

Public Class BatteryLogTests

    ' The log job: each start appends "hh:mm:ss - <battery percent>" to log/YYYYMMDD.txt beside the
    ' program, read from the power supply the device stand-in is pointed at.
    <Fact>
    Public Sub EachStartAppendsTheBatteryPercentToTodaysLog()
        Dim supply As String = Path.Combine(Path.GetTempPath(), "bl-supply-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Path.Combine(supply, "BAT0"))
        File.WriteAllText(Path.Combine(supply, "BAT0", "type"), "Battery" & vbLf)
        File.WriteAllText(Path.Combine(supply, "BAT0", "capacity"), "87" & vbLf)
        Environment.SetEnvironmentVariable("COREDLL_POWER_SUPPLY", supply)
        Dim logDir As String = Path.Combine(Path.GetDirectoryName(GetType(BatteryLog.Form1).Assembly.Location), "log")
        If Directory.Exists(logDir) Then Directory.Delete(logDir, True)

        For run As Integer = 1 To 2
            Using f As New BatteryLog.Form1()
                f.Show()
            End Using
        Next

        Dim lines() As String = File.ReadAllLines(Path.Combine(logDir, Now.ToString("yyyyMMdd") & ".txt"))
        Dim entries = Array.FindAll(lines, Function(l) l <> "")
        Assert.Equal(2, entries.Length)
        Assert.All(entries, Sub(l) Assert.Matches("^\d\d:\d\d:\d\d - 87$", l))
    End Sub

End Class
