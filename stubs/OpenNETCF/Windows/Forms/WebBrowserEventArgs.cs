// Stand-in for the event arguments of OpenNETCF.Windows.Forms.WebBrowser: the address concerned, and
// Cancel for Navigating.
using System;

namespace OpenNETCF.Windows.Forms
{
	public class WebBrowserNavigatedEventArgs : EventArgs
	{
		readonly Uri url;
		public WebBrowserNavigatedEventArgs(Uri url) { this.url = url; }
		public Uri Url { get { return url; } }
	}

	public class WebBrowserDocumentCompletedEventArgs : EventArgs
	{
		readonly Uri url;
		public WebBrowserDocumentCompletedEventArgs(Uri url) { this.url = url; }
		public Uri Url { get { return url; } }
	}

	public class WebBrowserNavigatingEventArgs : System.ComponentModel.CancelEventArgs
	{
		readonly Uri url;
		public WebBrowserNavigatingEventArgs(Uri url) { this.url = url; }
		public Uri Url { get { return url; } }
	}
}
