using System;
using System.Collections;
using System.Windows.Forms;

namespace MelvoVio.ShopEdge.UI
{
	/// <summary>
	/// The program's message pump: runs the main form and hands each window message it was asked
	/// to filter (AddMessageFilter) to the registered handlers in turn, until one consumes it.
	/// </summary>
	public class ApplicationEx
	{
		private static ArrayList filters = new ArrayList();
		private static ArrayList handlers = new ArrayList();

		public static void AddMessageFilter(WindowMessage message)
		{
			lock (filters)
				filters.Add((int)message);
		}

		public static void AddMessageHandler(IMessageFilter handler)
		{
			lock (handlers)
				handlers.Add(handler);
		}

		public static void RemoveMessageHandler(IMessageFilter handler)
		{
			lock (handlers)
				handlers.Remove(handler);
		}

		public static void Run(Form mainForm)
		{
			Application.AddMessageFilter(new Relay());
			Application.Run(mainForm);
		}

		public static void DoEvents()
		{
			Application.DoEvents();
		}

		public static void Exit()
		{
			Application.Exit();
		}

		private class Relay : System.Windows.Forms.IMessageFilter
		{
			public bool PreFilterMessage(ref System.Windows.Forms.Message message)
			{
				object[] current;
				lock (filters)
					if (!filters.Contains(message.Msg))
						return false;
				lock (handlers)
					current = handlers.ToArray();
				Microsoft.WindowsCE.Forms.Message m = Microsoft.WindowsCE.Forms.Message.Create(message.HWnd, message.Msg, message.WParam, message.LParam);
				foreach (IMessageFilter handler in current)
					if (handler.PreFilterMessage(ref m))
						return true;
				return false;
			}
		}
	}
}
