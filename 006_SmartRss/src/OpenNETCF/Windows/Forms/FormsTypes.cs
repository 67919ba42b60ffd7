using System;


namespace OpenNETCF.Windows.Forms
{
	/// <summary>
	/// Filters messages before they are dispatched
	/// </summary>
	public interface IMessageFilter
	{
		bool PreFilterMessage(ref Microsoft.WindowsCE.Forms.Message m);
	}

	/// <summary>
	/// An object that exposes a window handle
	/// </summary>
	public interface IWin32Window
	{
		IntPtr Handle
		{
			get;
		}
	}

	/// <summary>
	/// The field order sets the struct's memory layout, so keep it when passing MSG to native code.
	/// The point is split into pt_x and pt_y.
	/// </summary>
	internal struct MSG
	{
		public IntPtr hwnd;
		public int message;
		public IntPtr wParam;
		public IntPtr lParam;
		public int time;
		public int pt_x;
		public int pt_y;
	}

	public delegate void WebBrowserDocumentCompletedEventHandler(object sender, WebBrowserDocumentCompletedEventArgs e);
	public delegate void WebBrowserNavigatedEventHandler(object sender, WebBrowserNavigatedEventArgs e);
	public delegate void WebBrowserNavigatingEventHandler(object sender, WebBrowserNavigatingEventArgs e);
}
