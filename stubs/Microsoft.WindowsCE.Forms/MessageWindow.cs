// Stand-in for Microsoft.WindowsCE.Forms.MessageWindow: a hidden window that receives messages.
// Its Hwnd is a handle of this stand-in; PostMessage delivers to the window's WndProc on the thread
// that created it (its UI thread), SendMessage does the same and waits. An exception in WndProc is
// reported on standard error, not lost.
using System;
using System.Collections;
using System.Windows.Forms;

namespace Microsoft.WindowsCE.Forms
{
	public class MessageWindow : IDisposable
	{
		static readonly Hashtable windows = new Hashtable();
		static int lastHandle = 0x1000;

		readonly Control owner = new Control();
		readonly IntPtr hwnd;

		public MessageWindow()
		{
			owner.CreateControl();
			IntPtr created = owner.Handle;
			lock (windows)
			{
				hwnd = new IntPtr(++lastHandle);
				windows[hwnd] = this;
			}
		}

		public IntPtr Hwnd
		{
			get { return hwnd; }
		}

		protected virtual void WndProc(ref Message m)
		{
		}

		void Deliver(Message m)
		{
			try
			{
				WndProc(ref m);
			}
			catch (Exception e)
			{
				Console.Error.WriteLine("MessageWindow: message 0x" + m.Msg.ToString("X") + " failed: " + e);
			}
		}

		static MessageWindow Find(IntPtr hwnd)
		{
			lock (windows)
				return (MessageWindow)windows[hwnd];
		}

		public static void PostMessage(ref Message m)
		{
			MessageWindow w = Find(m.HWnd);
			if (w == null || w.owner.IsDisposed)
				return;
			Message copy = m;
			w.owner.BeginInvoke(new MethodInvoker(delegate { w.Deliver(copy); }));
		}

		public static void SendMessage(ref Message m)
		{
			MessageWindow w = Find(m.HWnd);
			if (w == null || w.owner.IsDisposed)
				return;
			Message copy = m;
			if (w.owner.InvokeRequired)
				w.owner.Invoke(new MethodInvoker(delegate { w.Deliver(copy); }));
			else
				w.Deliver(copy);
		}

		public void Dispose()
		{
			lock (windows)
				windows.Remove(hwnd);
			owner.Dispose();
		}
	}
}
