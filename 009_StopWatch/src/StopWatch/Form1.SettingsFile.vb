' Stores the form's settings in settings.ini, a text file under AppDir(), and loads them back.
' WriteFile writes each setting as two lines, a bracketed label and then the value. ReadFile reads
' the same pairs by position and discards every label, so both methods must list the fields in the
' same order. If the file is missing, ReadFile sets defaults and calls WriteFile before it opens
' the file.
Imports OpenNETCF.Win32
Imports Microsoft.Win32
Imports System.IO
Imports System.Text
Imports System.Drawing.Drawing2D
Imports System.Drawing.Text
Imports System.Runtime.InteropServices

Namespace Stopwatch
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    Private Sub ReadFile()

        Dim sr As StreamReader
        Dim s As String = String.Empty
        Dim Set_Encoding As System.Text.Encoding

        Set_Encoding = System.Text.Encoding.Default
        s = AppDir() & "settings.ini"

        ' A missing file gets default values. alarm and path are not set here, so they are written
        ' with whatever values they already hold.
        If Not File.Exists(s) Then
            mode = "stopwatch"
            decimals = 1
            dForeColor = "Coral"
            fBackColor = "Black"
            FontSize = "20"
            Frequency = 1000
            AllowSuspend = False : LightOn = False : SecondTimer = False : fDecimalSwitch = False : PowerLog = False

            WriteFile()
        End If

        ' By this point the file exists, either from before or from the WriteFile call above.
        sr = New StreamReader(New FileStream(s, FileMode.Open), Set_Encoding)

        With sr

            ' Each setting takes two reads. The first returns the label and the second overwrites
            ' it with the value. For example, "[Mode]" followed by "stopwatch" leaves mode set to
            ' "stopwatch".
            mode = .ReadLine()
            mode = .ReadLine()
            decimals = .ReadLine()
            decimals = .ReadLine()
            dForeColor = .ReadLine()
            dForeColor = .ReadLine()
            fBackColor = .ReadLine()
            fBackColor = .ReadLine()
            FontSize = .ReadLine()
            FontSize = .ReadLine()
            Frequency = .ReadLine()
            Frequency = .ReadLine()
            alarm = .ReadLine()
            alarm = .ReadLine()
            path = .ReadLine()
            path = .ReadLine()
            AllowSuspend = .ReadLine()
            AllowSuspend = .ReadLine()
            LightOn = .ReadLine()
            LightOn = .ReadLine()
            SecondTimer = .ReadLine()
            SecondTimer = .ReadLine()
            fDecimalSwitch = .ReadLine()
            fDecimalSwitch = .ReadLine()
            PowerLog = .ReadLine()
            PowerLog = .ReadLine()

            .Close()

        End With
    End Sub

    Private Sub WriteFile()

        Dim sw As StreamWriter
        Dim s As String = String.Empty
        Dim Set_Encoding As System.Text.Encoding

        Set_Encoding = System.Text.Encoding.Default
        s = AppDir() & "settings.ini"

        If Not File.Exists(s) Then
            ' Closing the new file releases its handle. FileMode.Truncate below needs the file to
            ' exist and fails if it does not.
            File.Create(s).Close()
        End If

        ' Truncate empties the file first, so no text from an older, longer file is left after the
        ' new lines.
        sw = New StreamWriter(New FileStream(s, FileMode.Truncate), Set_Encoding)

        With sw

            .WriteLine("[Mode]")
            .WriteLine(mode)

            .WriteLine("[Decimals]")
            .WriteLine(decimals)

            .WriteLine("[dForeColor]")
            .WriteLine(dForeColor)

            ' ReadFile never checks label text; only the line position decides which field a value
            ' goes into.
            .WriteLine("[fForeColor]")
            .WriteLine(fBackColor)

            .WriteLine("[FontSize]")
            .WriteLine(FontSize)

            .WriteLine("[Frequency]")
            .WriteLine(Frequency)

            .WriteLine("[Alarm]")
            .WriteLine(alarm)

            .WriteLine("[File]")
            .WriteLine(path)

            .WriteLine("[AllowSuspend]")
            .WriteLine(AllowSuspend)

            .WriteLine("[LightOn]")
            .WriteLine(LightOn)

            .WriteLine("[2ndTimer]")
            .WriteLine(SecondTimer)

            .WriteLine("[DecimalSwitch]")
            .WriteLine(fDecimalSwitch)

            .WriteLine("[PowerLog]")
            .WriteLine(PowerLog)

            .Close()

        End With
    End Sub

    Public Enum CREATE_FLAG As Integer
        CREATE_SUSPENDED = 4
        CREATE_NEW_CONSOLE = 16
    End Enum

    Public Enum InputMode As Integer
        Spell = 0
        T9 = 1
        Numbers = 2
        Text = 3
    End Enum

    Public Structure PROCESS_INFORMATION
        Public hProcess As IntPtr
        Public hThread As IntPtr
        Public dwProcessId As Integer
        Public dwThreadId As Integer
    End Structure

    ''' <summary>
    ''' Flags lets members combine bitwise. For example, Async Or Filename gives 1 + 131072 =
    ''' 131073.
    ''' </summary>
    <Flags()> _
    Public Enum SoundFlags As Integer
        Sync = 0
        Async = 1
        NoDefault = 2
        Memory = 4
        [Loop] = 8
        NoStop = 16
        Filename = 131072
    End Enum
End Class
End Namespace
