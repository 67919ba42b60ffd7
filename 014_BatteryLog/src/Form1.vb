' On startup the form stays hidden and loads today's log file from a "log" folder beside the
' executable into strtext. It then appends one line holding the time and the battery percentage
' from Powerstatus, writes the whole text back, and exits. ReadFile must run before WriteFile,
' because ReadFile creates the folder and sets fName through BuildFileName, and WriteFile reuses
' that name.
Imports System.IO
Imports System.Text

Public Class Form1
    Public strtext, logEntry, fName As String
    ''' <summary>
    ''' These fields are declared without a type, so they hold Object values. That lets each one
    ''' start as a number and become a zero-padded string.
    ''' </summary>
    Public cSec, cMin, cHour, cDay, cMonth, cYear

    Public Shared Sub Main()
        Application.Run(New Form1)
    End Sub

    ''' <summary>
    ''' Created in the constructor, so the battery reading is taken once, before Load runs.
    ''' </summary>
    Dim pstatus As Powerstatus

    Sub New()
        MyBase.New()

        pstatus = New Powerstatus()

        InitializeComponent()

    End Sub

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Hiding the form keeps the run from showing a window.
        Hide()
        strtext = ""
        ReadFile()
        BuildString()
        strtext = strtext + logEntry
        WriteFile()
        Me.Menu = Nothing
        Application.Exit()
    End Sub


    Private Function AppDir() As String
        ' Cuts the main module's full path after its last directory separator, so the result keeps
        ' the trailing separator and "log\" can be appended directly.
        Return System.Reflection.Assembly.GetExecutingAssembly() _
                                  .GetModules()(0).FullyQualifiedName.Substring(0, _
                                  System.Reflection.Assembly.GetExecutingAssembly() _
                                  .GetModules()(0).FullyQualifiedName.LastIndexOf(IO.Path.DirectorySeparatorChar) + 1)
    End Function

    ''' <summary>
    ''' Builds the name from the year, then the zero-padded month and day: month 3, day 7 gives a
    ''' name ending in "0307.txt".
    ''' </summary>
    Private Sub BuildFileName()

        cDay = Day(Now)
        cMonth = Month(Now)
        cYear = Year(Now)

        If (cDay < 10) Then
            cDay = "0" & cDay
        End If
        If (cMonth < 10) Then
            cMonth = "0" & cMonth
        End If

        fName = cYear & cMonth & cDay & ".txt"
    End Sub
    ''' <summary>
    ''' Builds the entry as hh:mm:ss plus the percentage: hour 9, minute 5, second 30 gives
    ''' "09:05:30 - " followed by b1.
    ''' </summary>
    Private Sub BuildString()

        logEntry = ""
        cDay = Day(Now)
        cMonth = Month(Now)
        cYear = Year(Now)
        cHour = Hour(Now)
        cMin = Minute(Now)
        cSec = Second(Now)

        If (cSec < 10) Then
            cSec = "0" & cSec
        End If
        If (cMin < 10) Then
            cMin = "0" & cMin
        End If
        If (cHour < 10) Then
            cHour = "0" & cHour
        End If
        logEntry = cHour & ":" & cMin & ":" & cSec
        logEntry = logEntry + " - " + pstatus.b1
    End Sub


    Private Sub ReadFile()
        Dim reader As TextReader
        Dim allLines() As String
        Dim i As Integer
        Dim filename As String

        'create log dir if not excists
        If (IO.Directory.Exists(AppDir() + "log\") = False) Then
            IO.Directory.CreateDirectory(AppDir() + "log\")
        End If

        BuildFileName()

        filename = AppDir() + "log\" + fName

        'create blank log file if not excist
        If (IO.File.Exists(filename) = False) Then
            IO.File.Create(filename).Close()
        End If

        reader = File.OpenText(filename)
        ' An empty file splits into one empty element, so strtext becomes a single line break
        ' before the new entry.
        allLines = Split(reader.ReadToEnd(), vbNewLine)

        reader.Close()

        ' Each split piece is appended with a line break, so every old line ends with one before
        ' logEntry is added.
        For i = 0 To allLines.GetUpperBound(0)
            strtext = strtext + allLines(i) + vbNewLine
        Next
    End Sub

    Private Sub WriteFile()
        Dim fs As FileStream
        Dim sw As StreamWriter
        Dim filename As String

        Dim Enc As Encoding = Encoding.Default

        filename = AppDir() + "log\" + fName

        'create blank log file if not excist
        If (IO.File.Exists(filename) = False) Then
            IO.File.Create(filename).Close()
        End If

        ' FileMode.Truncate fails if the file is missing, so it is created just above, then
        ' emptied and fully rewritten with strtext.
        fs = New FileStream(filename, FileMode.Truncate)
        sw = New StreamWriter(fs, Enc)

        With sw
            'Write text to the file
            .Write(strtext)
            'close the object and release resources
            .Close()
        End With

    End Sub
End Class
