using System.Net;

namespace SmartRss
{
	/// <summary>
	/// HTML and URL decoding of feed and stored text (System.Net.WebUtility does the work).
	/// </summary>
	public class HttpUtility
	{
		public static string HtmlDecode(string s)
		{
			return WebUtility.HtmlDecode(s);
		}

		public static string UrlDecode(string s)
		{
			return WebUtility.UrlDecode(s);
		}
	}
}
