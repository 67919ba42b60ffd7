// Stand-in for OpenNETCF.Windows.Forms.WebBrowser: shows the HTML given through DocumentText as plain
// rendered text (paragraphs, line breaks, list items and link addresses kept; tags dropped; entities
// decoded) in a read-only box, and raises Navigating and DocumentCompleted for every document set, as
// the device browser does (DocumentCompleted comes after the setter returns, through the message loop).
// Clear() empties the page history, so a new document set after it cannot go back; a document set
// without Clear() keeps the one before for GoBack, which raises Navigating, Navigated, DocumentCompleted.
using System;
using System.Collections;
using System.Text.RegularExpressions;
using System.Windows.Forms;

namespace OpenNETCF.Windows.Forms
{
	public class WebBrowser : Control
	{
		private readonly TextBox box = new TextBox();
		private readonly Stack history = new Stack();
		private string document = null;

		public event WebBrowserNavigatingEventHandler Navigating;
		public event WebBrowserNavigatedEventHandler Navigated;
		public event WebBrowserDocumentCompletedEventHandler DocumentCompleted;

		public WebBrowser()
		{
			box.Multiline = true;
			box.ReadOnly = true;
			box.ScrollBars = ScrollBars.Vertical;
			box.BackColor = System.Drawing.SystemColors.Window;
			Controls.Add(box);
		}

		protected override void OnResize(EventArgs e)
		{
			base.OnResize(e);
			box.Bounds = ClientRectangle;
		}

		public BorderStyle BorderStyle
		{
			get { return box.BorderStyle; }
			set { box.BorderStyle = value; }
		}

		/// <summary>Whether pictures would be loaded; the text rendering shows none either way.</summary>
		public bool DownloadImages { get; set; }

		public string DocumentText
		{
			get { return document ?? ""; }
			set
			{
				if (document != null)
					history.Push(document);
				Show(value ?? "", false);
			}
		}

		/// <summary>The page as the user sees it.</summary>
		public string DocumentPlainText
		{
			get { return box.Text; }
		}

		public bool CanGoBack
		{
			get { return history.Count > 0; }
		}

		public void GoBack()
		{
			if (history.Count > 0)
				Show((string)history.Pop(), true);
		}

		/// <summary>Empties the page and its history.</summary>
		public void Clear()
		{
			history.Clear();
			document = null;
			box.Text = "";
		}

		/// <summary>Stops loading; a text page is complete as soon as it is set.</summary>
		public void Stop()
		{
		}

		protected override void OnGotFocus(EventArgs e)
		{
			base.OnGotFocus(e);
			box.Focus();
			box.Select(0, 0);
		}

		private void Show(string html, bool navigated)
		{
			Uri blank = new Uri("about:blank");
			WebBrowserNavigatingEventArgs ne = new WebBrowserNavigatingEventArgs(blank);
			if (Navigating != null)
				Navigating(this, ne);
			if (ne.Cancel)
				return;
			document = html;
			string t = Regex.Replace(html, @"<(head|script|style)[\s>].*?</\1>|\r|\n", " ", RegexOptions.IgnoreCase | RegexOptions.Singleline);
			t = Regex.Replace(t, @"<a\s[^>]*href=""([^""]*)""[^>]*>(.*?)</a>", "$2 [$1]", RegexOptions.IgnoreCase | RegexOptions.Singleline);
			t = Regex.Replace(t, @"<li[^>]*>", "\r\n - ", RegexOptions.IgnoreCase);
			t = Regex.Replace(t, @"<br\s*/?>|</?(p|div|h\d|ul|ol|tr|table)[^>]*>", "\r\n", RegexOptions.IgnoreCase);
			t = Regex.Replace(Regex.Replace(t, @"<[^<>]*>", ""), "[ \t]+", " ");
			t = Regex.Replace(t, @"( ?\r\n ?)+", "\r\n");
			box.Text = System.Net.WebUtility.HtmlDecode(t).Trim();
			if (navigated && Navigated != null)
				Navigated(this, new WebBrowserNavigatedEventArgs(blank));
			if (IsHandleCreated)
				BeginInvoke(new MethodInvoker(Completed));
			else
				Completed();
		}

		private void Completed()
		{
			if (DocumentCompleted != null)
				DocumentCompleted(this, new WebBrowserDocumentCompletedEventArgs(new Uri("about:blank")));
		}
	}
}
