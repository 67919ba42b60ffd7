// Stand-in for OpenNETCF.Windows.Forms.HTMLViewer: shows the HTML given through Source as plain text,
// as the WebBrowser stand-in renders it.
namespace OpenNETCF.Windows.Forms
{
	public class HTMLViewer : WebBrowser
	{
		/// <summary>Address of a page; kept only (the programs pass their HTML through Source).</summary>
		public string Url { get; set; }

		public string Source
		{
			get { return DocumentText; }
			set
			{
				Clear();
				DocumentText = value;
			}
		}
	}
}
