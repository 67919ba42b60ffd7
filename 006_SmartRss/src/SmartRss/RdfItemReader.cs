/*
 * Reads one RDF item into an Rss20Item from a reader positioned on the item's start tag. It leaves
 * the reader on the matching end tag so the channel reader can continue from there. Child elements
 * are matched by local name.
 */
using System;
using System.Xml;

namespace SmartRss
{
	public class RdfItemReader
	{
		#region member and constructor
		private XmlTextReader _reader;
		
		public RdfItemReader(XmlTextReader reader)
		{
			_reader = reader;
		}

		#endregion

		#region methods

		public Rss20Item Read()
		{
			Rss20Item item = new Rss20Item();

			// The attribute is looked up by its prefixed name, so it is found only when the
			// document uses the rdf prefix; otherwise Guid falls back to the title.
			string guid = _reader.GetAttribute("rdf:about");

			if (guid != null)
			{
				item.Guid = guid;
			}

			while (!((_reader.LocalName == "item") && (_reader.NodeType == XmlNodeType.EndElement)) && !_reader.EOF)
			{
				_reader.Read();

				if (_reader.NodeType == XmlNodeType.Element)
				{
					switch(_reader.LocalName)
					{
						case "title":
							item.Title = HttpUtility.HtmlDecode(_reader.ReadString());
							break;
						case "link":
							item.Link = HttpUtility.UrlDecode(_reader.ReadString());
							break;
						case "description":
							item.Description = HttpUtility.HtmlDecode(_reader.ReadString());
							break;
						case "creator":
							item.Author = HttpUtility.HtmlDecode(_reader.ReadString());
							break;
						case "date":
							item.PubDate = Helper.ParseDateTime(_reader.ReadString());
							item.NoPubDate = false;
							break;
						case "encoded":
							// Whichever comes last, content:encoded or description, ends up as the
							// description.
							if (_reader.Prefix =="content")
								item.Description = HttpUtility.HtmlDecode(_reader.ReadString());
							break;
					}
				}
			}

			return item;
		}

		#endregion
	}
}
