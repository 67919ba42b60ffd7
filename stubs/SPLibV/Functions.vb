' Stand-in for SPLibV.Functions (vendor helper library): elapsed-time text, the device owner's name,
' help pages beside the program, new IDs, the program folder, and per-vendor settings kept in a file.
Public Class Functions

    ''' <summary>An elapsed time kept as a Date counted from tick zero, as h:mm:ss:fff (1 h 2 min 3.456 s = "1:02:03:456").</summary>
    Public Function TimeElapsedString(ByVal Value As Date) As String
        Dim t As New TimeSpan(Value.Ticks)
        Return String.Format("{0}:{1:00}:{2:00}:{3:000}", Math.Floor(t.TotalHours), t.Minutes, t.Seconds, t.Milliseconds)
    End Function

    ''' <summary>The owner name set on the device (setting ControlPanel/Owner, Name); by default the machine's user.</summary>
    Public Function GetOwnerName() As String
        Dim Name As String = New AppSettings("ControlPanel", "Owner").GetAppSetting("", "Name")
        If Name = "" Then Name = Environment.UserName
        Return Name
    End Function

    ''' <summary>Reads an .htm page beside the program and replaces each %Key% by its value (pairs: key, value, ...).</summary>
    Public Function ReadHelpFile(ByVal FileName As String, ByVal ParamArray KeyValues() As String) As String
        Dim Text As String = IO.File.ReadAllText(IO.Path.Combine(GetAppDir(), FileName))
        For i As Integer = 0 To KeyValues.Length - 2 Step 2
            Text = Text.Replace("%" & KeyValues(i) & "%", KeyValues(i + 1))
        Next
        Return Text
    End Function

    Public Function NewGuid() As Guid
        Return Guid.NewGuid()
    End Function

    ''' <summary>The program's folder, ending in a separator.</summary>
    Public Function GetAppDir() As String
        Dim Dir As String = AppDomain.CurrentDomain.BaseDirectory
        If Not Dir.EndsWith(IO.Path.DirectorySeparatorChar) Then Dir &= IO.Path.DirectorySeparatorChar
        Return Dir
    End Function

    ''' <summary>Settings of one vendor's program (the device keeps them in the registry), in
    ''' ~/.config/&lt;vendor&gt;/&lt;app&gt;.settings as "section/key=value" lines.</summary>
    Public Class AppSettings
        Private strFile As String

        Public Sub New(ByVal Vendor As String, ByVal App As String)
            strFile = IO.Path.Combine(IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), Vendor), App & ".settings")
        End Sub

        Public Function GetAppSetting(ByVal Section As String, ByVal Key As String) As String
            If Not IO.File.Exists(strFile) Then Return ""
            For Each Line As String In IO.File.ReadAllLines(strFile)
                If Line.StartsWith(Section & "/" & Key & "=") Then Return Line.Substring(Section.Length + Key.Length + 2)
            Next
            Return ""
        End Function

        Public Sub SetAppSetting(ByVal Section As String, ByVal Key As String, ByVal Value As String)
            Dim Lines As New List(Of String)
            If IO.File.Exists(strFile) Then Lines.AddRange(IO.File.ReadAllLines(strFile))
            Lines.RemoveAll(Function(l) l.StartsWith(Section & "/" & Key & "="))
            Lines.Add(Section & "/" & Key & "=" & Value)
            IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(strFile))
            IO.File.WriteAllLines(strFile, Lines.ToArray())
        End Sub
    End Class

End Class
