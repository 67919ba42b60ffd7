// Stand-in for OpenNETCF.Windows.Forms.ApplicationEx: runs the program on the desktop's
// System.Windows.Forms.Application, with OpenNETCF message filters bridged to desktop ones.
using System;

namespace OpenNETCF.Windows.Forms
{
	public class ApplicationEx
	{
		public static void Run(System.Windows.Forms.Form mainForm)
		{
			System.Windows.Forms.Application.Run(mainForm);
		}

		public static void DoEvents()
		{
			System.Windows.Forms.Application.DoEvents();
		}

		public static void Exit()
		{
			System.Windows.Forms.Application.Exit();
		}

		public static void AddMessageFilter(IMessageFilter filter)
		{
			System.Windows.Forms.Application.AddMessageFilter(new Bridge(filter));
		}

		// Hands each desktop message to the OpenNETCF filter as a device message.
		class Bridge : System.Windows.Forms.IMessageFilter
		{
			readonly IMessageFilter filter;

			public Bridge(IMessageFilter filter)
			{
				this.filter = filter;
			}

			public bool PreFilterMessage(ref System.Windows.Forms.Message m)
			{
				Microsoft.WindowsCE.Forms.Message cf = Microsoft.WindowsCE.Forms.Message.Create(m.HWnd, m.Msg, m.WParam, m.LParam);
				return filter.PreFilterMessage(ref cf);
			}
		}
	}
}
