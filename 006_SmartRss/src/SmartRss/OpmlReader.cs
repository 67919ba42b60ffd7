/*
 * Reads an OPML file or URL into a flat, sorted ChannelLinkCollection and ignores the folder
 * structure. Every outline element with a non-empty xmlUrl becomes one link carrying its title,
 * decoded URL and category attribute. A document without an opml element raises
 * RssInvalidFeedException.
 */
using System;
using System.Xml;

namespace SmartRss
{
	public class OpmlReader
	{
		#region constructor, data member and properties
		
		private string _url = String.Empty;
		public string Url
		{
			get{return _url;}
			set{_url = value;}
		}

		public OpmlReader(string url)
		{
			Url = url;
		}
		
		#endregion

		#region methods

		public ChannelLinkCollection Read()
		{
			ChannelLinkCollection links = new ChannelLinkCollection();
			XmlTextReader reader = new XmlTextReader(_url);
			reader.XmlResolver = null;

			while (!reader.EOF)
			{
				reader.Read();

				if (reader.LocalName == "opml" && reader.NodeType == XmlNodeType.Element)
				{     
					// Everything after the opening opml tag is scanned to the end of the input, so
					// outlines nested at any depth are collected.
					while (!reader.EOF)
					{
						reader.Read();
						
						if (reader.LocalName == "outline" && reader.NodeType == XmlNodeType.Element)
						{
							string title = reader.GetAttribute("title");
							string xmlUrl = reader.GetAttribute("xmlUrl");
							string category = reader.GetAttribute("category");

							//only add the url which is valid
							if (xmlUrl!=null && xmlUrl!="")
							{
								ChannelLink link = new ChannelLink();
								if (title != "" && title != null)
								{
									link.Title = title;
								}
								else
								{
									// Without a title, the decoded URL is shown instead.
									link.Title = HttpUtility.UrlDecode(xmlUrl);
								}
								link.ChannelUrl = HttpUtility.UrlDecode(xmlUrl);

								if (category != null && category!="")
								{
									link.Category = category;
								}

								links.Add(link);
							}
						}
					}

					links.Sort();

					return links;
				}
			}

			// This is reached only when the input ends before any opml element is found.
			throw new RssInvalidFeedException("Not a valid Opml file.");
		}

		#endregion
	}
}
