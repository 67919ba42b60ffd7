Imports System.Runtime.InteropServices


Public Class Form1
	'Deklaration af de nødvendige structure-type

	Public Structure PROCESS_INFORMATION
  		Public hProcess As IntPtr
  		Public hThread As IntPtr
  		Public dwProcessId As Int32
  		Public dwThreadId As Int32
	End Structure

	Public Enum CREATE_FLAG As Int32
  		CREATE_SUSPENDED = &H4
  		CREATE_NEW_CONSOLE = &H10
	End Enum


	'Deklaration af de nødvendige API-metoder
    Public Declare Function CreateProcess Lib "Coredll" (ByVal pszImageName As String, ByVal pszCmdLine As String, ByVal Res1 As Int32, ByVal Res2 As Int32, ByVal Res3 As Int32, ByVal fdwCreate As CREATE_FLAG, ByVal Res4 As Int32, ByVal Res5 As Int32, ByVal Res6 As Int32, ByRef pProcInfo As PROCESS_INFORMATION) As Int32

    Public Declare Function CreateProcess Lib "Coredll" (ByVal pszImageName As String, ByVal pszEmptyPath As Int32, ByVal Res1 As Int32, ByVal Res2 As Int32, ByVal Res3 As Int32, ByVal fdwCreate As CREATE_FLAG, ByVal Res4 As Int32, ByVal Res5 As Int32, ByVal Res6 As Int32, ByRef pProcInfo As PROCESS_INFORMATION) As Int32
	
	Public Declare Function CloseHandle Lib "Coredll" ( ByVal hObject As IntPtr ) As Int32

	' I DOTNET API call is "GetLastError(), here I have defined the API call as is done in CE.
	<System.Runtime.InteropServices.DllImport("coredll.dll")> _
	Public Shared Function GetLastError() As Int32
	End Function
	
	Public Shared Sub Main()
		Application.Run(new Form1())
	End Sub
	
	Public Sub New()
		MyBase.New()
		
		'This call is required by the Windows Form Designer.
		InitializeComponent()
		
		'Add any initialization after the InitializeComponent() call
		
	End Sub
	
	Private Sub Form1_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
		Me.Hide
		
		Dim result As Int32
		Dim procInfo As PROCESS_INFORMATION
		Dim exePath As String
		
		exePath = Me.AppDir & "Stopwatch.exe"
		
		' The literal 0 selects the Int32 overload, so no command line is passed, and zero flags
		' start the child running rather than suspended.
		result = CreateProcess (exePath, 0,0,0,0,0,0,0,0, procInfo)
		If result > 0 Then 
			' Closing only releases this launcher's handles; the stopwatch keeps running.
			CloseHandle(procInfo.hProcess)
			CloseHandle(procInfo.hThread)
		End If
		
		' Exits whether or not the launch succeeded.
		Me.Menu = Nothing
		Application.Exit
	End Sub
	
	Private Function AppDir() as string
		Dim strT As String
		strT = System.Reflection.Assembly.GetExecutingAssembly.GetModules()(0).FullyQualifiedName 
		' Keeps the trailing backslash so a file name can be appended. With no backslash the index
		' is -1 + 1 = 0, giving an empty string.
		AppDir = strT.Substring(0,strT.LastIndexOf(IO.Path.DirectorySeparatorChar)+1)
	End Function
	

End Class
