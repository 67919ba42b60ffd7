/*
 * Static helpers wrap native Windows CE and WinInet calls to test an internet connection for a
 * URL, launch iexplore.exe with a URL, and find a control's native window handle. The handle
 * lookup briefly sets Control.Capture so the control's window holds mouse capture, reads that
 * window back with GetCapture, and then releases capture. SetInputMode uses the same lookup and
 * then messages the first child of that window. The string overloads parse through Uri first, so a
 * malformed string throws UriFormatException before any native call is made.
 */
using System;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using Microsoft.WindowsCE.Forms;

namespace MelvoVio.ShopEdge.UI
{
	/// <summary>
	/// Wraps native calls used by the user interface.
	/// </summary>
	public class APIProvider
	{
		#region Constants

		private const int GW_CHILD = 5;
		private const uint EM_SETINPUTMODE = 222;

		#endregion //Constants


		#region Native Methods

		[DllImport("Wininet.dll", EntryPoint = "InternetCheckConnection")]
		private static extern bool InternetCheckConnection(string URL, int flags, int reserved);

		[DllImport("coredll.Dll", EntryPoint = "CreateProcess")]
		private static extern int CreateProcess(string strImageName, string strCmdLine, IntPtr pProcessAttributes, IntPtr pThreadAttributes, int bInheritsHandle, int dwCreationFlags, IntPtr pEnvironment, IntPtr pCurrentDir, byte[] bArray, ProcessInfo oProc);

		[DllImport("coredll.dll", EntryPoint = "GetCapture")]
		private static extern IntPtr GetCapture();

		[DllImport("coredll.dll", EntryPoint = "GetWindow")]
		private static extern IntPtr GetWindow(IntPtr hWnd, int uCmd);

		[DllImport("coredll.dll", EntryPoint = "SendMessage")]
		private static extern uint SendMessage(IntPtr hWnd, uint msg, uint wParam, uint lParam);

		#endregion //Native Methods


		#region Construction

		public APIProvider()
		{
		}

		#endregion //Construction


		#region Public Methods

		public static bool CheckConnection(string url)
		{
			return CheckConnection(new Uri(url));
		}

		public static bool CheckConnection(Uri url)
		{
			// Flag value 1 is WinInet's FLAG_ICC_FORCE_CONNECTION, which asks for a real
			// connection attempt to the URL's host.
			return InternetCheckConnection(url.ToString(), 1, 0);
		}

		public static void OpenIE(string url)
		{
			OpenIE(new Uri(url));
		}

		public static void OpenIE(Uri url)
		{
			ProcessInfo processInfo = new ProcessInfo();
			// The URL string is the entire command line, and ProcessInfo receives the new process
			// and thread handles and IDs.
			CreateProcess("iexplore.exe", url.ToString(), IntPtr.Zero, IntPtr.Zero, 0, 0, IntPtr.Zero, IntPtr.Zero, new byte[128], processInfo);
		}

		public static void SetInputMode(Control ctrl, InputMode mode)
		{
			ctrl.Capture = true;
			IntPtr handle = GetCapture();
			ctrl.Capture = false;
			// GW_CHILD returns the first child of the captured window, and the input-mode message
			// is sent to that child.
			IntPtr childHandle = GetWindow(handle, GW_CHILD);
			// The mode is cast to int and then to uint so that its enum value can pass through as
			// lParam.
			SendMessage(childHandle, EM_SETINPUTMODE, 0, (uint)(int)mode);
		}

		public static IntPtr GetControlHandle(Control control)
		{
			control.Capture = true;
			IntPtr handle = GetCapture();
			control.Capture = false;
			return handle;
		}

		#endregion //Public Methods


		#region ProcessInfo

		/// <summary>
		/// Sequential layout keeps the four ints in declared order so they line up with the native
		/// process-information fields.
		/// </summary>
		[StructLayout(LayoutKind.Sequential)]
		private class ProcessInfo
		{
			private int process;
			private int thread;
			private int processID;
			private int threadID;

			public ProcessInfo()
			{
			}

			public int Process
			{
				get { return process; }
				set { process = value; }
			}

			public int Thread
			{
				get { return thread; }
				set { thread = value; }
			}

			public int ProcessID
			{
				get { return processID; }
				set { processID = value; }
			}

			public int ThreadID
			{
				get { return threadID; }
				set { threadID = value; }
			}
		}

		#endregion //ProcessInfo
	}
}
