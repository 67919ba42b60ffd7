/*
 * Declares Windows CE system calls from coredll.dll as static methods, and adds helpers that turn
 * failed results into API.Exception. The uint and IntPtr Check overloads both reduce to
 * Check(bool), which reads GetLastError when the result is false. The private constructor means
 * the class is used only through its static members.
 */
using System;
using System.Runtime.InteropServices;
using System.Windows.Forms;

namespace WinAPI
{
    /// <summary>
    /// Device operating system calls.
    /// </summary>
    public sealed class API
    {
        /// <summary>
        /// Never assigned, so it holds IntPtr.Zero, and Check(IntPtr) therefore treats a zero
        /// handle as failure.
        /// </summary>
        public static readonly IntPtr InvalidHandle;

        [DllImport("coredll.Dll", EntryPoint = "CreateProcess")]
        private static extern int CreateProcess(string strImageName, string strCmdLine, IntPtr pProcessAttributes, IntPtr pThreadAttributes, int bInheritsHandle, int dwCreationFlags, IntPtr pEnvironment, IntPtr pCurrentDir, byte[] bArray, ProcessInfo oProc);

        [DllImport("coredll.Dll", EntryPoint = "PlaySound")]
        public static extern int PlaySound(string strImageName, IntPtr pProcessAttributes, int Param);

        [DllImport("coredll.dll", EntryPoint = "GetLastError")]
        public static extern uint GetLastError();

        [DllImport("coredll.dll", EntryPoint = "FindWindow")]
        public static extern IntPtr FindWindow(string ClassName, string WindowName);

        [DllImport("coredll.dll", EntryPoint = "ShowWindow")]
        public static extern bool ShowWindow(IntPtr handle, SW_Param p);

        [DllImport("coredll.dll", EntryPoint = "KernelIoControl")]
        public static extern bool KernelIoControl(int IoControlCode, IntPtr InputBuffer, int InputBufferSize, byte[] OutputBuffer, int OutputBufferSize, ref int BytesReturned);

        [DllImport("coredll.dll", EntryPoint = "SipShowIM")]
        public static extern bool SipShowIM(SIPF_FLAG p);

        private API()
        {
        }

        public static void OpenIE(string param)
        {
            ProcessInfo pi = new ProcessInfo();
            // Starts iexplore.exe with param as its command line; the return value is not checked.
            CreateProcess("iexplore.exe", param, IntPtr.Zero, IntPtr.Zero, 0, 0, IntPtr.Zero, IntPtr.Zero, new byte[128], pi);
        }

        public static void Check(ErrorCode err)
        {
            // The enum name goes into the message, e.g. "WinAPI::System error
            // #ERROR_NO_MORE_ITEMS".
            if (err != ErrorCode.NO_ERROR)
                throw new Exception("WinAPI::System error #" + err);
        }

        public static void Check(bool result)
        {
            if (!result)
            {
                uint err = GetLastError();
                // A false result with a last error of 0 does not throw.
                if (err != 0)
                    throw new Exception("WinAPI::System error #" + err);
            }
        }

        public static void Check(uint result)
        {
            // Zero means failure, e.g. 0 becomes Check(false).
            Check(result != 0);
        }

        public static void Check(IntPtr result)
        {
            Check(result != InvalidHandle);
        }

        public class ProcessInfo
        {
            public int Process;
            public int Thread;
            public int ProcessID;
            public int ThreadID;
        }

        /// <summary>
        /// Inside API this name hides System.Exception, so each throw new Exception in this class
        /// creates this type.
        /// </summary>
        public class Exception : SystemException
        {
            public Exception()
            {
            }

            public Exception(string text) : base(text)
            {
            }

            /// <summary>
            /// Because of that hiding, innerException must be an API.Exception rather than any
            /// System.Exception.
            /// </summary>
            public Exception(string text, Exception innerException) : base(text, innerException)
            {
            }
        }

        public enum ErrorCode : int
        {
            NO_ERROR = 0,
            ERROR_NO_MORE_ITEMS = 259,
        }

        public enum SIPF_FLAG : int
        {
            SIPF_ON = 1,
            SIPF_OFF = 0,
        }

        public enum SW_Param : int
        {
            SW_HIDE = 0,
            SW_SHOWNORMAL = 1,
            SW_SHOWNOACTIVATE = 4,
            SW_SHOW = 5,
            SW_MINIMIZE = 6,
            SW_SHOWNA = 8,
            SW_SHOWMAXIMIZED = 11,
            SW_MAXIMIZE = 12,
            SW_RESTORE = 13,
        }
    }
}
