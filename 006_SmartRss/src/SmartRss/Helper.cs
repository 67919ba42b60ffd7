using System;
using System.Drawing;
using System.Globalization;
using System.IO;
using System.Net;
using System.Resources;
using System.Text;
using System.Text.RegularExpressions;
using System.Windows.Forms;

namespace SmartRss
{
	/// <summary>
	/// Shared helpers: embedded images and strings, text measuring, dates, and the writers whose
	/// output Feeds2, Rss20ChannelReader and ShowManager read back.
	/// </summary>
	public class Helper
	{
		/// <summary>
		/// Manifest name of an embedded bitmap or icon (the files of the Images folder).
		/// </summary>
		public static string GetImageResourcePath(string file)
		{
			return "SmartRss.Images." + file;
		}

		public static ResourceManager GetResManager()
		{
			return new ResourceManager("SmartRss.Strings", typeof(Helper).Assembly);
		}

		/// <summary>
		/// rm's text for key.lang, or pDefault when the table has none.
		/// </summary>
		public static string GetLocalizedString(string key, string lang, string pDefault, ResourceManager rm)
		{
			string s = rm == null ? null : rm.GetString(key + "." + lang);
			return s == null ? pDefault : s;
		}

		/// <summary>
		/// Puts the table's text for "&lt;English text&gt;.&lt;lang&gt;" on the form, its controls and
		/// its menus. A language the table has no "lang.&lt;code&gt;" entry for is not supported.
		/// </summary>
		public static void TranslateForm(Control form, ResourceManager rm, string lang)
		{
			if (lang == null || lang == "")
				lang = "en";
			if (rm.GetString("lang." + lang) == null)
				throw new NotSupportedException(lang);
			TranslateControl(form, rm, lang);
			Form f = form as Form;
			if (f != null && f.Menu != null)
				TranslateMenu(f.Menu.MenuItems, rm, lang);
		}

		private static void TranslateControl(Control c, ResourceManager rm, string lang)
		{
			c.Text = GetLocalizedString(c.Text, lang, c.Text, rm);
			foreach (Control child in c.Controls)
				TranslateControl(child, rm, lang);
		}

		private static void TranslateMenu(Menu.MenuItemCollection items, ResourceManager rm, string lang)
		{
			foreach (MenuItem m in items)
			{
				m.Text = GetLocalizedString(m.Text, lang, m.Text, rm);
				TranslateMenu(m.MenuItems, rm, lang);
			}
		}

		public static void ErrorMsg(string msg, string caption)
		{
			MessageBox.Show(msg, caption, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1);
		}

		/// <summary>
		/// Shows the table's text for key (or defaultMsg) as an information message.
		/// </summary>
		public static void ShowInfoMsg(string defaultMsg, string key, SmartRssConfig config, ResourceManager rm)
		{
			MessageBox.Show(GetLocalizedString(key, config.Lang, defaultMsg, rm), "SmartRss", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1);
		}

		/// <summary>
		/// Size of s wrapped to width pixels.
		/// </summary>
		public static SizeF MeasureStringExtend(Graphics g, string s, Font font, int width)
		{
			return g.MeasureString(s == null ? "" : s, font, Math.Max(1, width));
		}

		public static int MeasureLabelHeight(Graphics g, Label label)
		{
			return (int)Math.Ceiling(MeasureStringExtend(g, label.Text, label.Font, label.Width).Height);
		}

		/// <summary>
		/// s cut to fit width pixels on one line, ending in "..." when cut; null gives "".
		/// </summary>
		public static string ShortString(string s, Graphics g, Font font, int width)
		{
			if (s == null)
				return "";
			if (g.MeasureString(s, font).Width <= width)
				return s;
			int n = s.Length;
			while (n > 0 && g.MeasureString(s.Substring(0, n) + "...", font).Width > width)
				n--;
			return s.Substring(0, n) + "...";
		}

		static readonly string[] zones = { "GMT", "+0000", "UT", "+0000", "Z", "+0000", "EST", "-0500", "EDT", "-0400", "CST", "-0600", "CDT", "-0500", "MST", "-0700", "MDT", "-0600", "PST", "-0800", "PDT", "-0700" };

		/// <summary>
		/// Local time of an RFC 822 date ("Mon, 01 Jan 2024 09:00:00 GMT" or "+0100"), an ISO 8601 /
		/// dc:date, the config form "2005/07/24 04:00:00 GMT" or a bare "H:M" (today); MinValue if none fits.
		/// </summary>
		public static DateTime ParseDateTime(string s)
		{
			if (s == null)
				return DateTime.MinValue;
			s = s.Trim();
			Match m = Regex.Match(s, @"^(?:[A-Za-z]{3},?\s*)?(\d{1,2} [A-Za-z]{3} \d{2,4} \d{1,2}:\d{2}(?::\d{2})?)\s*([A-Z]{1,3}|[+-]\d{4})?$");
			if (m.Success)
			{
				string zone = m.Groups[2].Value == "" ? "+0000" : m.Groups[2].Value;
				for (int i = 0; i < zones.Length; i += 2)
					if (zones[i] == zone)
						zone = zones[i + 1];
				if (zone[0] != '+' && zone[0] != '-')
					zone = "+0000";
				s = m.Groups[1].Value + " " + zone.Insert(3, ":");
				DateTimeOffset dto;
				if (DateTimeOffset.TryParseExact(s, new string[] { "d MMM yyyy H:mm:ss zzz", "d MMM yyyy H:mm zzz", "d MMM yy H:mm:ss zzz", "d MMM yy H:mm zzz" }, CultureInfo.InvariantCulture, DateTimeStyles.None, out dto))
					return dto.LocalDateTime;
				return DateTime.MinValue;
			}
			DateTime d;
			if (DateTime.TryParse(s, CultureInfo.InvariantCulture, DateTimeStyles.AllowWhiteSpaces, out d))
				return d;
			return DateTime.MinValue;
		}

		/// <summary>
		/// One line of plain text: tags dropped, line breaks and runs of white space made one space.
		/// </summary>
		public static string CleanupString(string s)
		{
			if (s == null)
				return "";
			s = Regex.Replace(s, "<[^>]*>", "");
			return Regex.Replace(s, @"\s+", " ").Trim();
		}

		public static void DeleteItemDescriptionFile(string subDataPath, string desFileName)
		{
			if (desFileName == null || desFileName == "")
				return;
			string path = subDataPath + "\\" + desFileName;
			if (File.Exists(path))
				File.Delete(path);
		}

		/// <summary>
		/// The body behind url (a web address, a file:// address or a local path), read as UTF-8.
		/// </summary>
		public static string GetHTMLFromUrl(string url)
		{
			if (File.Exists(url))
				return File.ReadAllText(url, Encoding.UTF8);
			WebRequest request = WebRequest.Create(url);
			request.Timeout = 45000;
			using (WebResponse response = request.GetResponse())
			using (StreamReader reader = new StreamReader(response.GetResponseStream(), Encoding.UTF8))
				return reader.ReadToEnd();
		}

		/// <summary>
		/// Query string that tells the init-list server which program asks.
		/// </summary>
		public static string GetAgentCode()
		{
			return "agent=SmartRss&ver=" + typeof(Helper).Assembly.GetName().Version.ToString();
		}

		private static string Xml(string s)
		{
			return System.Security.SecurityElement.Escape(s == null ? "" : s);
		}

		private static string Html(string s)
		{
			return Xml(WebUtility.HtmlEncode(s == null ? "" : s));
		}

		private static string Url(string s)
		{
			return Xml(WebUtility.UrlEncode(s == null ? "" : s));
		}

		private static string Date(DateTime d)
		{
			if (d == DateTime.MinValue)
				return "";
			return d.ToUniversalTime().ToString("r", CultureInfo.InvariantCulture);
		}

		/// <summary>
		/// One entry of the feed list file, as Feeds2.FromFile reads it.
		/// </summary>
		public static string ChannelLinkToXmlString(ChannelLink link)
		{
			return "<channelLink><title>" + Html(link.Title) + "</title><channelFileName>" + Html(link.ChannelFileName)
				+ "</channelFileName><channelUrl>" + Url(link.ChannelUrl) + "</channelUrl><newItemCount>" + link.NewItemCount
				+ "</newItemCount><totalItemCount>" + link.TotalItemCount + "</totalItemCount><podcastShowCount>" + link.PodcastShowCount
				+ "</podcastShowCount><category>" + Xml(link.Category) + "</category></channelLink>";
		}

		/// <summary>
		/// One outline of an exported OPML file, as OpmlReader reads it.
		/// </summary>
		public static string ChannelLinkToOpmlString(ChannelLink link)
		{
			return "<outline title=\"" + Xml(link.Title) + "\" xmlUrl=\"" + Xml(link.ChannelUrl) + "\" category=\"" + Xml(link.Category) + "\" />";
		}

		/// <summary>
		/// A stored channel (.chn), as Rss20ChannelReader reads it. An item not stored yet gets its
		/// description written to Data\fileName\&lt;ticks&gt; and DesFileName set to that file.
		/// </summary>
		public static string Rss20ChannelToXmlString(Rss20Channel channel, SmartRssConfig config, string fileName)
		{
			StringBuilder sb = new StringBuilder();
			sb.Append("<?xml version=\"1.0\" ?><rss version=\"2.0\"><channel>");
			sb.Append("<title>" + Html(channel.Title) + "</title><link>" + Url(channel.Link) + "</link><webMaster>" + Html(channel.WebMaster) + "</webMaster>");
			sb.Append("<lastBuildDate>" + Date(channel.LastBuildDate) + "</lastBuildDate><channelUrl>" + Url(channel.ChannelUrl) + "</channelUrl>");
			for (int i = 0; i < channel.Items.Count; i++)
			{
				Rss20Item item = channel.Items[i];
				if (item.DesFileName == "")
				{
					item.DesFileName = SmartRssFile.SaveFile(config.SubDataPath, fileName, null, item.Description);
				}
				sb.Append("<item><title>" + Html(item.Title) + "</title><link>" + Url(item.Link) + "</link><author>" + Html(item.Author) + "</author>");
				sb.Append("<guid>" + Url(item.Guid) + "</guid>");
				if (!item.NoPubDate)
				{
					sb.Append("<pubDate>" + Date(item.PubDate) + "</pubDate>");
				}
				sb.Append("<desFileName>" + Xml(item.DesFileName) + "</desFileName><isRead>" + item.IsRead + "</isRead>");
				if (item.Enclosure != null)
				{
					sb.Append("<enclosure url=\"" + Xml(item.Enclosure.Url) + "\" type=\"" + Xml(item.Enclosure.Type) + "\" length=\"" + item.Enclosure.Length + "\" />");
				}
				sb.Append("</item>");
			}
			sb.Append("</channel></rss>");
			return sb.ToString();
		}

		/// <summary>
		/// One entry of PodcastShows.xml, as ShowManager reads it.
		/// </summary>
		public static string PodcastShowToXmlString(PodCast.PodcastShow show)
		{
			return "<podcastShow><title>" + Html(show.Title) + "</title><url>" + Url(show.Url) + "</url><length>" + show.Length
				+ "</length><downloadedLength>" + show.DownloadedLength + "</downloadedLength><state>" + (int)show.State
				+ "</state><errMsg>" + Html(show.ErrMsg) + "</errMsg><showDate>" + Date(show.ShowDate) + "</showDate></podcastShow>";
		}

		/// <summary>
		/// The article page: title (linked), author and date, the stored body, and the enclosure.
		/// </summary>
		public static string Rss20ItemToHtmlString(Rss20Item item, string webMaster, DateTime buildDate, SmartRssConfig config)
		{
			string body = item.Description;
			if (body == "")
			{
				body = SmartRssFile.ReadFile(config.SubDataPath, item.DesFileName);
			}
			string author = item.DisplayAuthor == "" ? webMaster : item.DisplayAuthor;
			DateTime date = item.NoPubDate ? buildDate : item.PubDate;
			StringBuilder sb = new StringBuilder();
			sb.Append("<html><head><meta http-equiv=\"Content-Type\" content=\"text/html; charset=utf-8\"><title>" + WebUtility.HtmlEncode(item.Title) + "</title></head><body>");
			sb.Append("<h3><a href=\"" + WebUtility.HtmlEncode(item.Link) + "\">" + WebUtility.HtmlEncode(item.Title) + "</a></h3>");
			sb.Append("<p><small>" + WebUtility.HtmlEncode(author) + " - " + date.ToString("yyyy-MM-dd HH:mm") + "</small></p>");
			sb.Append("<div>" + body + "</div>");
			if (item.Enclosure != null)
			{
				sb.Append("<p><a href=\"" + WebUtility.HtmlEncode(item.Enclosure.Url) + "\">" + WebUtility.HtmlEncode(item.Enclosure.Url) + "</a> (" + item.Enclosure.Length + " bytes)</p>");
			}
			sb.Append("</body></html>");
			return sb.ToString();
		}
	}
}
