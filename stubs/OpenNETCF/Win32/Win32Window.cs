// Stand-in for OpenNETCF.Win32.Win32Window: the window functions the programs call.
using System;
using System.Windows.Forms;

namespace OpenNETCF.Win32
{
	public class Win32Window
	{
		/// <summary>
		/// The window that holds the mouse capture: the handle of the open form, or control on it, whose
		/// Capture is set; zero when none holds it.
		/// </summary>
		public static IntPtr GetCapture()
		{
			foreach (Form f in Application.OpenForms)
			{
				Control c = Captured(f);
				if (c != null)
					return c.Handle;
			}
			return IntPtr.Zero;
		}

		static Control Captured(Control c)
		{
			if (c.Capture)
				return c;
			foreach (Control child in c.Controls)
			{
				Control found = Captured(child);
				if (found != null)
					return found;
			}
			return null;
		}

		/// <summary>
		/// Codes of a notification message header (NMHDR.code).
		/// </summary>
		public enum NotificationMessage
		{
		}
	}
}
