using System.Windows.Forms;
using OpenNETCF.Windows.Forms;

namespace SmartRss
{
	/// <summary>
	/// Application message filter that hands the key presses the article browser receives to
	/// BrowserKeyProc (mainFrm pages articles with 2 and 5). The browser still gets the key.
	/// </summary>
	public class KeyFilter : OpenNETCF.Windows.Forms.IMessageFilter
	{
		private const int WM_KEYDOWN = 0x100;
		private Control _browser;

		public event KeyProc BrowserKeyProc;

		public KeyFilter(Control browser)
		{
			_browser = browser;
		}

		public bool PreFilterMessage(ref Microsoft.WindowsCE.Forms.Message m)
		{
			if (m.Msg == WM_KEYDOWN && _browser.Visible && _browser.ContainsFocus && BrowserKeyProc != null)
			{
				BrowserKeyProc((int)m.WParam);
			}
			return false;
		}
	}
}
