// Stand-in for OpenNETCF.Win32.Win32Window: the window functions of coredll the programs call.
using System;
using System.Runtime.InteropServices;

namespace OpenNETCF.Win32
{
	public class Win32Window
	{
		[DllImport("coredll.dll", EntryPoint = "GetCapture")]
		public static extern IntPtr GetCapture();

		/// <summary>
		/// Codes of a notification message header (NMHDR.code).
		/// </summary>
		public enum NotificationMessage
		{
		}
	}
}
