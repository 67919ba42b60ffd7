/*
 * Reads an RDF channel from a shared XmlTextReader into an Rss20Channel until the end of the
 * input. Each item element is handed to RdfItemReader, which advances the same reader to that
 * item's end tag before this loop continues.
 */
using System.Xml;

namespace SmartRss
{
	public class RdfChannelReader
	{
		#region member and constructor

		private XmlTextReader _reader;

		public RdfChannelReader(XmlTextReader reader)
		{
			this._reader = reader;
		}

		#endregion

		#region methods

		public Rss20Channel Read()
		{
			Rss20Channel channel = new Rss20Channel();

			while (!_reader.EOF)
			{
				_reader.Read();

				string sLocalName = _reader.LocalName;
				// The switch checks only the local name, so prefixed elements such as dc:date
				// match as well; title keeps the first value found, while creator and date keep
				// the last.
				switch(sLocalName)
				{
					case "title":
						if (channel.Title == "")
							channel.Title = HttpUtility.HtmlDecode(_reader.ReadString());
						break;
					case "link":
						// Only the first link is kept; later link elements, such as an image or
						// text-input link, are ignored.
						if (string.IsNullOrEmpty(channel.Link))
							channel.Link = HttpUtility.UrlDecode(_reader.ReadString());
						break;
					case "creator":
						channel.WebMaster = HttpUtility.HtmlDecode(_reader.ReadString());
						break;
					case "lastBuildDate":
					case "date":
						channel.LastBuildDate = Helper.ParseDateTime(_reader.ReadString());
						break;
					case "item":
						RdfItemReader itemReader = new RdfItemReader(_reader);
						Rss20Item item = itemReader.Read();
						channel.Items.Add(item);
						break;
				}
			}

			return channel;
		}

		#endregion
	}
}
