/*
 * Handles window messages for the login form: message 0x0401 makes it pass SH.GetMessage() to
 * loginFrm.ProcessMessage, and every message then goes to the base handler.
 */
using System.Windows.Forms;
using Microsoft.WindowsCE.Forms;

namespace Sanktrum
{
	public class MsgWindow:MessageWindow
	{
		private loginFrm pLoginFrm;
		public MsgWindow(loginFrm msgform)
		{
			pLoginFrm=msgform;
		}

		protected override void WndProc(ref Microsoft.WindowsCE.Forms.Message msg)
		{
			switch (msg.Msg) 
			{
				case 0x0401:		pLoginFrm.ProcessMessage(Shared.SH.GetMessage()); break;
			}

			base.WndProc(ref msg);
		}

	}
}
