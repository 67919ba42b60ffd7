// Stand-in for OpenNETCF.Windows.Forms.HTMLViewer: shows the HTML given through Source as plain text
// (paragraphs, line breaks and list items kept; tags dropped; entities decoded) in a read-only box.
using System;
using System.Text.RegularExpressions;
using System.Windows.Forms;

namespace OpenNETCF.Windows.Forms
{
	public class HTMLViewer : Control
	{
		private readonly TextBox box = new TextBox();
		private string source = "";

		public HTMLViewer()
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
			box.Size = ClientSize;
		}

		public BorderStyle BorderStyle
		{
			get { return box.BorderStyle; }
			set { box.BorderStyle = value; }
		}

		/// <summary>Address of a page; kept only (the programs pass their HTML through Source).</summary>
		public string Url { get; set; }

		public string Source
		{
			get { return source; }
			set
			{
				source = value ?? "";
				string t = Regex.Replace(source, @"<(head|script|style)[\s>].*?</\1>|\r|\n", " ", RegexOptions.IgnoreCase | RegexOptions.Singleline);
				t = Regex.Replace(t, @"<li[^>]*>", "\r\n - ", RegexOptions.IgnoreCase);
				t = Regex.Replace(t, @"<br\s*/?>|</?(p|div|h\d|ul|ol|tr|table)[^>]*>", "\r\n", RegexOptions.IgnoreCase);
				t = Regex.Replace(Regex.Replace(t, "<[^>]*>", ""), "[ \t]+", " ");
				t = Regex.Replace(t, @"( ?\r\n ?)+", "\r\n");
				box.Text = System.Net.WebUtility.HtmlDecode(t).Trim();
			}
		}
	}
}
