' Declares the state and native entry points of the main form of a Windows CE application. Main
' builds a Form1 and hands it to Application.Run, whose message loop lasts until that form closes.
' The constructor calls InitializeComponent before any control field is touched. Most shared
' values are public fields typed Object, so arithmetic and comparisons on them are resolved late,
' at run time. Native calls into coredll.dll cover window focus, messaging, process launching,
' error codes and sound, and the WithEvents fields let Handles clauses attach handlers whenever a
' field is assigned.
Imports System.Drawing
Imports System.Data.SqlTypes
Imports System.Math
Imports System.Windows.Forms
Imports system.text
Imports System.IO
Imports System.Diagnostics
Imports OpenNETCF.Notification
Imports Microsoft.WindowsCE.Forms
Imports OpenNETCF.WindowsCE.Forms

Namespace Stopwatch
Partial Public Class Form1
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Asks the system to bring the window with this handle to the front; the Boolean result is
    ''' False when the request is refused.
    ''' </summary>
    Private Declare Function SetForegroundWindow Lib "coredll.dll" (ByVal hWnd As IntPtr) As Boolean
    ''' <summary>
    ''' Returns the handle of the window holding mouse capture on this thread, or IntPtr.Zero when
    ''' none does.
    ''' </summary>
    Private Declare Function GetCapture Lib "coredll.dll" () As IntPtr
    Private Declare Function GetWindow Lib "coredll.dll" (ByVal hWnd As IntPtr, ByVal uCmd As Integer) As IntPtr
    ''' <summary>
    ''' Every argument and the result are UShort, so callers must pass values from 0 to 65535; a
    ''' wider Integer converted to UShort throws an OverflowException under the default checked
    ''' conversion.
    ''' </summary>
    Private Declare Function SendMessage Lib "coredll.dll" (ByVal hWnd As IntPtr, ByVal msg As UShort, ByVal wParam As UShort, ByVal lParam As UShort) As UShort

    #Region " Windows Form Designer generated code "

    ''' <summary>
    ''' Entry point: Application.Run blocks until the form it was given closes, and then the process
    ''' ends.
    ''' </summary>
    Public Shared Sub Main()
        System.Windows.Forms.Application.Run(New Form1())
    End Sub 'Main
    Friend WithEvents MenuItem1 As System.Windows.Forms.MenuItem
    Friend WithEvents MainMenu1 As System.Windows.Forms.MainMenu

    ''' <summary>
    ''' InitializeComponent creates the controls behind the Friend fields, so any code that reads
    ''' those fields must come after this call.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub 'New

#Region "Declaration"

    Public swatch As New Stopwatch
    ''' <summary>
    ''' In VB one As clause covers every name in the list, so all of these are Object and start as
    ''' Nothing; the first arithmetic on a Nothing value treats it as zero, and comparisons between
    ''' boxed values are resolved by the VB runtime at each call.
    ''' </summary>
    Public i, par, mFile, TimerIsRunning, LastClick, clicked, decimals, Frequency, b1, b2, FontSize, OldFontSize As Object
    Public dForeColor, fBackColor, doForeColor, foBackColor As Object
    Public alarm, mode, lastmode, PlayLoop, countdown, cAction As Object
    ''' <summary>
    ''' Also Object, so a value stored here keeps whatever boxed type it was assigned, Integer or
    ''' Double, and mixing those types changes the result type of later arithmetic.
    ''' </summary>
    Public frac, Ssec, Smin, Suur, Asec, Amin, Auur As Object
    Public Csec, Cmin, Cuur As Object
    Public CTsec, CTmin, CTuur, ClockSec, ClockMin, ClockUur, Tsec, keepopen As Object
    Public AllowSuspend, LightOn, SecondTimer, fDecimalSwitch, PowerLog As Object
    Public path As String
    ''' <summary>
    ''' Created together with the form, so it exists before the constructor body runs.
    ''' </summary>
    Public light As New Backlight
    ''' <summary>
    ''' Starts at 0.0 until something assigns it.
    ''' </summary>
    Public firstResult As Double


#End Region

#Region "Flags"

    ''' <summary>
    ''' Returns nonzero on success; each handle that CreateProcess places in pProcInfo stays open
    ''' until it is passed here.
    ''' </summary>
    Public Declare Function CloseHandle Lib "coredll.dll" (ByVal hObject As IntPtr) As Integer

    ''' <summary>
    ''' Passing a String for the command line selects this overload; the result is nonzero on
    ''' success, and pProcInfo is filled through ByRef.
    ''' </summary>
    Public Declare Function CreateProcess Lib "coredll.dll" (ByVal pszImageName As String, ByVal pszCmdLine As String, ByVal Res1 As Int32, ByVal Res2 As Int32, ByVal Res3 As Int32, ByVal fdwCreate As CREATE_FLAG, ByVal Res4 As Int32, ByVal Res5 As Int32, ByVal Res6 As Int32, ByRef pProcInfo As PROCESS_INFORMATION) As Integer
    ''' <summary>
    ''' Passing an Int32 (usually 0) for the command line selects this overload, so the native side
    ''' receives a null pointer instead of a string.
    ''' </summary>
    Public Declare Function CreateProcess Lib "coredll.dll" (ByVal pszImageName As String, ByVal pszEmptyPath As Int32, ByVal Res1 As Int32, ByVal Res2 As Int32, ByVal Res3 As Int32, ByVal fdwCreate As CREATE_FLAG, ByVal Res4 As Int32, ByVal Res5 As Int32, ByVal Res6 As Int32, ByRef pProcInfo As PROCESS_INFORMATION) As Integer


    ''' <summary>
    ''' Reads the thread's last native error code; read it right after the failing call, because
    ''' later native calls can replace it.
    ''' </summary>
    Public Declare Function GetLastError Lib "coredll.dll" () As Integer
    ''' <summary>
    ''' Plays the named sound file; the result is nonzero when the system accepts the request.
    ''' </summary>
    Public Declare Function SndPlaySound Lib "coredll.dll" Alias "sndPlaySoundW" (ByVal soundFile As String, ByVal flags As SoundFlags) As Int32
    ' The same entry point with the name as a pointer, so IntPtr.Zero ("no sound") reaches it as null.
    Public Declare Function SndPlaySound Lib "coredll.dll" Alias "sndPlaySoundW" (ByVal soundFile As IntPtr, ByVal flags As SoundFlags) As Int32

    #End Region

    ''' <summary>
    ''' Only forwards to the base Form, which releases the window handle and disposes the controls
    ''' it contains.
    ''' </summary>
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents MenuItem2 As System.Windows.Forms.MenuItem
    Friend WithEvents MainMenu2 As System.Windows.Forms.MainMenu
    Friend WithEvents MenuItem3 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem4 As System.Windows.Forms.MenuItem
    ''' <summary>
    ''' Windows.Forms timers raise Tick on the UI thread, so their handlers can update labels and
    ''' panels directly, but a long handler delays painting and every other timer.
    ''' </summary>
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    ''' <summary>
    ''' Several MainMenu instances exist, but a form shows only the one assigned to its Menu
    ''' property, so switching the soft-key menu means reassigning that property.
    ''' </summary>
    Friend WithEvents MainMenu3 As System.Windows.Forms.MainMenu
    Friend WithEvents Timer5 As System.Windows.Forms.Timer
    Friend WithEvents MenuItem5 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem6 As System.Windows.Forms.MenuItem
    Friend WithEvents lblTIMER1 As System.Windows.Forms.Label
    Friend WithEvents ComboBox1 As System.Windows.Forms.ComboBox
    Friend WithEvents CheckBox1 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox2 As System.Windows.Forms.CheckBox
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents MainMenu4 As System.Windows.Forms.MainMenu
    Friend WithEvents MenuItem7 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem8 As System.Windows.Forms.MenuItem
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents Panel4 As System.Windows.Forms.Panel
    Friend WithEvents MainMenu5 As System.Windows.Forms.MainMenu
    Friend WithEvents MenuItem9 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem11 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem13 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem12 As System.Windows.Forms.MenuItem
    Friend WithEvents Timer6 As System.Windows.Forms.Timer
    Friend WithEvents MenuItem16 As System.Windows.Forms.MenuItem
    Friend WithEvents Timer7 As System.Windows.Forms.Timer
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox2 As System.Windows.Forms.TextBox
    Friend WithEvents MainMenu6 As System.Windows.Forms.MainMenu
    Friend WithEvents MenuItem19 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem20 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem21 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem22 As System.Windows.Forms.MenuItem
    Friend WithEvents ComboBox2 As System.Windows.Forms.ComboBox
    Friend WithEvents ComboBox3 As System.Windows.Forms.ComboBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Timer3 As System.Windows.Forms.Timer
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents MainMenu8 As System.Windows.Forms.MainMenu
    Friend WithEvents MenuItem27 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem28 As System.Windows.Forms.MenuItem
    Friend WithEvents ComboBox4 As System.Windows.Forms.ComboBox
    Friend WithEvents CheckBox3 As System.Windows.Forms.CheckBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Panel5 As System.Windows.Forms.Panel
    Friend WithEvents Panel6 As System.Windows.Forms.Panel
    Friend WithEvents Timer8 As System.Windows.Forms.Timer
    Friend WithEvents MenuItem14 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem15 As System.Windows.Forms.MenuItem
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents CheckBox4 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox5 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox6 As System.Windows.Forms.CheckBox
    Friend WithEvents Panel7 As System.Windows.Forms.Panel
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents CheckBox7 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox8 As System.Windows.Forms.CheckBox
    Friend WithEvents MainMenu7 As System.Windows.Forms.MainMenu
    Friend WithEvents MenuItem24 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem25 As System.Windows.Forms.MenuItem
    Friend WithEvents TextBox3 As System.Windows.Forms.TextBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents MenuItem18 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem17 As System.Windows.Forms.MenuItem
    Friend WithEvents Timer2 As System.Windows.Forms.Timer
    Friend WithEvents lblTIMER2 As System.Windows.Forms.Label
    Friend WithEvents lblFRAC1 As System.Windows.Forms.Label
    Friend WithEvents Timer4 As System.Windows.Forms.Timer
    Friend WithEvents MenuItem26 As System.Windows.Forms.MenuItem
    Friend WithEvents Panel8 As System.Windows.Forms.Panel
    Friend WithEvents MenuItem23 As System.Windows.Forms.MenuItem
    Friend WithEvents Timer9 As System.Windows.Forms.Timer
    Friend WithEvents TextBox4 As System.Windows.Forms.TextBox
    Friend WithEvents Timer10 As System.Windows.Forms.Timer
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents Panel9 As System.Windows.Forms.Panel
    Friend WithEvents CheckBox9 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox10 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox11 As System.Windows.Forms.CheckBox
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents CheckBox12 As System.Windows.Forms.CheckBox
    Friend WithEvents ComboBox5 As System.Windows.Forms.ComboBox
    Friend WithEvents CheckBox13 As System.Windows.Forms.CheckBox
    Friend WithEvents MenuItem10 As System.Windows.Forms.MenuItem
    ''' <summary>
    ''' Assigning a new object to a WithEvents field detaches the Handles-declared handlers from the
    ''' old object and attaches them to the new one.
    ''' </summary>
    Friend WithEvents Timer11 As System.Windows.Forms.Timer
#End Region
End Class
End Namespace
