/*
 * Reads an RSS 2.0 channel from a shared XmlTextReader into an Rss20Channel and stops at the
 * channel end tag. Each item element is delegated to Rss20ItemReader on the same reader. A missing
 * title or date is filled in after the loop.
 */
using System;
using System.Xml;

namespace SmartRss
{
	public class Rss20ChannelReader
	{
		#region member and constructor

		private XmlTextReader _reader;

		public Rss20ChannelReader(XmlTextReader reader)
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

				if (_reader.Name == "channel" && _reader.NodeType == XmlNodeType.EndElement)
				{
					break;
				}
				else if (_reader.NodeType == XmlNodeType.Element)
				{
					switch(_reader.LocalName)
					{
						case "title":
							// The first non-empty title wins and later ones, such as an image
							// title, are skipped; a whitespace-only title trims to empty, so a
							// later title can still fill it.
							if (channel.Title == "")
							{	
								channel.Title = HttpUtility.HtmlDecode(_reader.ReadString().Trim());
							}
							
							break;
						case "link":
							// Only the first link is kept; an image or text-input link comes later.
							if (channel.Link == "")
							{
								channel.Link = HttpUtility.UrlDecode(_reader.ReadString().Trim());
							}
							break;
						case "webMaster": 
						case "creator":
							channel.WebMaster = HttpUtility.HtmlDecode(_reader.ReadString().Trim());
							break;
						case "lastBuildDate":
						case "date":
							channel.LastBuildDate = Helper.ParseDateTime(_reader.ReadString());
							break;
						case "item":
							Rss20ItemReader itemReader = new Rss20ItemReader(this._reader);
							Rss20Item item = itemReader.Read();
							channel.Items.Add(item);
							break;
						case "channelUrl":
							channel.ChannelUrl = HttpUtility.UrlDecode(_reader.ReadString());
							break;
					} //end switch
				}
			} //end while

			// Without a title, the link stands in as the display name.
			if (channel.Title == "")
			{
				channel.Title = channel.Link;
			}
			if (channel.LastBuildDate == DateTime.MinValue) //can not parse date from string
			{
				// This also covers a feed with no date element at all, because the field starts at
				// MinValue; the current time is substituted and flagged.
				channel.NoLastBuildDate = true;
				channel.LastBuildDate = DateTime.Now;
			}

			return channel;
		}

		#endregion
	}
}
