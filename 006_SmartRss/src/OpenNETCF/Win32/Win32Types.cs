using System;


namespace OpenNETCF.Win32
{
	/// <summary>
	/// Mouse key states
	/// </summary>
	[Flags()]
	public enum MK
	{
		/// <summary>
		/// Flags combine, e.g. LBUTTON | SHIFT = 0x5.
		/// </summary>
		LBUTTON = 0x1,
		RBUTTON = 0x2,
		SHIFT = 0x4,
		CONTROL = 0x8,
		MBUTTON = 0x10
	}

	/// <summary>
	/// Header of a notification message
	/// </summary>
	public struct NMHDR
	{
		public IntPtr hwndFrom;
		public int idFrom;
		public Win32Window.NotificationMessage code;
	}
}
