Imports System.Runtime.InteropServices

''' <summary>
''' What the screens share: the "changed" flag, paths, storage volumes, starting device programs
''' (browser, cab installer) and the clock sync. Device calls go through coredll.
''' </summary>
Module General

    ''' <summary>A tweak was written: the device needs a soft reset. Main reads it on Exit.</summary>
    Public RegChd As Boolean
    ''' <summary>The last answer of the time service; empty when there was none.</summary>
    Public timeAnswer As String = ""

    <StructLayout(LayoutKind.Sequential)> Private Structure SYSTEMTIME
        Public wYear, wMonth, wDayOfWeek, wDay, wHour, wMinute, wSecond, wMilliseconds As Short
    End Structure

    Private Declare Function CreateProcess Lib "coredll" (ByVal image As String, ByVal cmdLine As String, ByVal pa As IntPtr, ByVal ta As IntPtr, ByVal inherit As Integer, ByVal flags As Integer, ByVal env As IntPtr, ByVal dir As IntPtr, ByVal si As IntPtr, ByVal pi() As Integer) As Integer
    Private Declare Function SetSystemTime Lib "coredll" (ByRef st As SYSTEMTIME) As Integer

    ''' <summary>The program's folder, without a trailing "\".</summary>
    Public Function AppPath() As String
        Return IO.Path.GetDirectoryName(Reflection.Assembly.GetExecutingAssembly().Location)
    End Function

    ''' <summary>The system: Windows CE 4.x is Windows Mobile 2003, the one this program is made for (and
    ''' the one it runs as off the device).</summary>
    Public ReadOnly Property OSType() As String
        Get
            If Environment.OSVersion.Platform = PlatformID.WinCE And Environment.OSVersion.Version.Major <> 4 Then Return "Windows CE " & Environment.OSVersion.Version.ToString()
            Return "Windows Mobile 2003"
        End Get
    End Property

    ''' <summary>Starts a device program; says so when it cannot be started.</summary>
    Public Sub Execute(ByVal exe As String, ByVal args As String)
        Dim pi(3) As Integer, started As Integer
        Try
            started = CreateProcess(exe, args, IntPtr.Zero, IntPtr.Zero, 0, 0, IntPtr.Zero, IntPtr.Zero, IntPtr.Zero, pi)
        Catch ex As Exception
            started = 0
        End Try
        If started = 0 Then MessageBox.Show(exe & " is not available on this device.", "Not available", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
    End Sub

    ''' <summary>Extracts a cab carried in the program (if it carries it) beside it and installs it with
    ''' wceload: the fallback when a registry write did not stick.</summary>
    Public Sub ExtraeAndExec(ByVal cabName As String)
        Dim cab As String = AppPath() & "\" & cabName
        Dim s As IO.Stream = Reflection.Assembly.GetExecutingAssembly().GetManifestResourceStream(cabName)
        If Not s Is Nothing Then
            Dim f As IO.FileStream = IO.File.Create(cab), buf(s.Length - 1) As Byte
            s.Read(buf, 0, buf.Length) : f.Write(buf, 0, buf.Length) : f.Close() : s.Close()
        End If
        Execute("\windows\wceload.exe", """" & cab & """")
    End Sub

    ''' <summary>The storage volumes: the root folders the device flags Temporary. Off the device the
    ''' folder named by TWEAKS2K2_VOLUMES stands for the root: each of its folders is a volume.</summary>
    Public Function GetStorageCardNames() As String()
        Dim root As String = Environment.GetEnvironmentVariable("TWEAKS2K2_VOLUMES")
        Dim names As New ArrayList, d As IO.DirectoryInfo
        For Each d In New IO.DirectoryInfo(IIf(root = "", "\", root)).GetDirectories()
            If root <> "" Or (d.Attributes And IO.FileAttributes.Temporary) <> 0 Then names.Add(d.Name)
        Next
        Return names.ToArray(GetType(String))
    End Function

    ''' <summary>The volume of a device path: "\SD Card\Temporary Internet Files\" gives "SD Card".</summary>
    Public Function GetDriveName(ByVal path As String) As String
        Return path.TrimStart("\"c).Split("\"c)(0)
    End Function

    ''' <summary>Asks the NIST Internet Time Service (daytime protocol) for the time and keeps its answer
    ''' in timeAnswer. The server is TWEAKS2K2_TIME_SERVER ("host" or "host:port"), else time.nist.gov.</summary>
    Public Sub TimeSynchr()
        Dim server() As String = (Environment.GetEnvironmentVariable("TWEAKS2K2_TIME_SERVER") & "").Split(":"c)
        If server(0) = "" Then server = New String() {"time.nist.gov"}
        Try
            Dim c As New Net.Sockets.TcpClient(server(0), IIf(server.Length > 1, CInt(server(server.Length - 1)), 13))
            c.ReceiveTimeout = 5000
            timeAnswer = New IO.StreamReader(c.GetStream()).ReadToEnd().Trim()
            c.Close()
        Catch ex As Exception
            timeAnswer = ""
        End Try
    End Sub

    ''' <summary>Sets the device clock from timeAnswer ("JJJJJ YY-MM-DD HH:MM:SS ... UTC(NIST) *").</summary>
    Public Sub ponHora()
        Dim f() As String = timeAnswer.Split(" "c), t As Date, st As SYSTEMTIME
        Try
            t = Date.ParseExact(f(1) & " " & f(2), "yy-MM-dd HH:mm:ss", Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.AssumeUniversal Or Globalization.DateTimeStyles.AdjustToUniversal)
            st.wYear = t.Year : st.wMonth = t.Month : st.wDay = t.Day : st.wDayOfWeek = t.DayOfWeek
            st.wHour = t.Hour : st.wMinute = t.Minute : st.wSecond = t.Second
            If SetSystemTime(st) = 0 Then Throw New Exception()
            MessageBox.Show("Clock adjusted: " & t.ToLocalTime().ToString(), "Adjust Clock")
        Catch ex As Exception
            MessageBox.Show("Could not set the clock from: " & timeAnswer, "Adjust Clock", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
        End Try
    End Sub

End Module
