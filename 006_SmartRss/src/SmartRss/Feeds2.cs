/*
 * Holds the subscribed channel links and keeps them in step with the channel files on disk.
 * FromFile and ToFile load and save the list as XML, and ToOpmlFile exports it as OPML. AddChannel
 * takes a freshly read channel: it stores a new one or calls MergeChannelAt to fold it into the
 * stored file, trims each channel to MaxItemsPerChannel, queues podcast shows and gathers
 * image-bearing item descriptions into PreFetchedHtml. SilentRetrieveChannel downloads one channel
 * and feeds it through AddChannel; RemoveChannelLink and TruncateList edit the files and the list
 * together.
 */
using System;
using System.IO;
using System.Text;
using System.Windows.Forms;


namespace SmartRss
{
	public class Feeds2
	{
		#region Variables
		/// <summary>
		/// Every per-channel lookup here, whether FindByUrl, FindIndex or RemoveChannelLink, treats
		/// ChannelUrl as the key of this list.
		/// </summary>
		private ChannelLinkCollection _items = new ChannelLinkCollection();

		private SmartRssConfig _config = null;
		protected PodCast.ShowManager _showManager = null;
		/// <summary>
		/// Replaced by each AddChannel call that pre-fetches or merges, so it only holds the
		/// descriptions gathered by the latest call.
		/// </summary>
		protected string _preFetchedHtml = "";
		#endregion


		#region Constructors
		public Feeds2(SmartRssConfig config, PodCast.ShowManager pManager)
		{
			_config = config;
			_showManager = pManager;
		}

		#endregion

		#region Get Internal Properties

		public ChannelLink this[int index]
		{
			get
			{
				return Items[index];
			}
			set
			{
				Items[index] = value;
			}
		}

		public ChannelLinkCollection Items
		{
			get{ return _items;}
			set{ _items = value;}
		}
		#endregion

		#region Links List Management

		public int Count
		{
			get{ return	_items.Count;}
		}

		public string PreFetchedHtml
		{
			get{ return _preFetchedHtml;}
			set{ _preFetchedHtml = value;}
		}


		/// <summary>
		/// Builds a new, sorted collection on each read, grouping links by Category and summing
		/// their counts; for example, two "News" links with 3 and 2 new items give one category
		/// with ChannelCount 2 and NewItemCount 5.
		/// </summary>
		public CategoryCollection Categories
		{
			get
			{
				CategoryCollection categories = new CategoryCollection();
				for(int i = 0; i < Items.Count; i ++)
				{
					int j = categories.FindByName(Items[i].Category);
					if(j == -1)
					{
						Category cat = new Category(Items[i].Category);
						cat.ChannelCount = 1;
						cat.NewItemCount = Items[i].NewItemCount;
						cat.TotalItemCount = Items[i].TotalItemCount;
						categories.Add(cat);
					}
					else
					{
						Category cat = categories[j];
						cat.ChannelCount = cat.ChannelCount + 1;
						cat.NewItemCount = cat.NewItemCount + Items[i].NewItemCount;
						cat.TotalItemCount = cat.TotalItemCount + Items[i].TotalItemCount;
					}
				}
				categories.Sort();
				return categories;
			}
		}

		/// <summary>
		/// Recomputed on each read as the sum of every link's NewItemCount.
		/// </summary>
		public int NewItemCount
		{
			get
			{
				int newItemCount = 0;
				for(int i = 0; i<_items.Count; i++)
				{
					newItemCount = newItemCount + _items[i].NewItemCount;
				}
				return newItemCount;
			}
		}


		#endregion

		#region To and From file
		public void ToFile()
		{
			// Overwrites the data file rather than appending, writing UTF-8 and one XML fragment
			// per link between the feeds tags.
			StreamWriter sw = new StreamWriter(_config.DataFilePathAndName, false, System.Text.Encoding.UTF8);
			sw.Write("<?xml version=\"1.0\" ?>");
			sw.Write("<feeds>");
			for(int i = 0; i < Items.Count; i ++)
			{
				sw.Write(Helper.ChannelLinkToXmlString(this[i]));
			}
			sw.Write("</feeds>");
			sw.Close();
		}

		public void ToOpmlFile()
		{
			// The OPML export always goes to SmartRss.opml in DataPath, replacing any earlier
			// export.
			StreamWriter sw = new StreamWriter(_config.DataPath + @"\SmartRss.opml", false, System.Text.Encoding.UTF8); 
			sw.Write("<?xml version=\"1.0\" ?>");
			sw.Write("<opml version=\"1.0\">");
			sw.Write("<body>");

			for(int i=0; i < Items.Count; i ++)
			{
				sw.Write(Helper.ChannelLinkToOpmlString(this[i]));
			}

			sw.Write("</body>");
			sw.Write("</opml>");
			sw.Close();
		}
		/// <summary>
		/// Clears the list first, so an unreadable file leaves it holding only the channels parsed
		/// before the failure; parse errors are rethrown when the file exists.
		/// </summary>
		public void FromFile()
		{
			this.Items.Clear();

			System.Xml.XmlTextReader  reader = null;

			try
			{
				reader = new System.Xml.XmlTextReader (_config.DataFilePathAndName);
				// With no resolver, the reader does not fetch external DTDs or entities named in
				// the file.
				reader.XmlResolver = null;
				while (!reader.EOF)
				{
					reader.Read();
					// Only elements named channelLink start a record; anything else at this level
					// is skipped.
					switch (reader.LocalName)
					{
						case "channelLink":
							ChannelLink channelLink = new ChannelLink();
							while (!reader.EOF)
							{
								reader.Read();
								// A link is added only once its closing tag is reached, so a
								// record cut off by the end of the file is dropped.
								if (reader.LocalName == "channelLink" && reader.NodeType == System.Xml.XmlNodeType.EndElement)
								{
									this.Items.Add(channelLink);
									break;
								}
								else
								{
									switch (reader.LocalName)
									{
										case "title":
											// Title and file name are HTML-decoded and the URL is
											// URL-decoded, while category is taken as read.
											channelLink.Title = HttpUtility.HtmlDecode(reader.ReadString());
											break;
										case "channelFileName":
											channelLink.ChannelFileName = HttpUtility.HtmlDecode(reader.ReadString());
											break;
										case "channelUrl":
											channelLink.ChannelUrl = HttpUtility.UrlDecode(reader.ReadString());
											break;
										case "newItemCount":
											// A non-numeric count throws, which ends the whole
											// load and is passed on to the caller.
											channelLink.NewItemCount = Int32.Parse(reader.ReadString());
											break;
										case "totalItemCount":
											channelLink.TotalItemCount = Int32.Parse(reader.ReadString());
											break;
										case "podcastShowCount":
											channelLink.PodcastShowCount = Int32.Parse(reader.ReadString());
											break;
										case "category":
											channelLink.Category = reader.ReadString();
											break;
									}
								}
							}
							break;
						default:
							break;
					}
				}
			}
			catch
			{
				// A missing data file, as on a first run, just leaves the list empty.
				if(File.Exists(_config.DataFilePathAndName))
				{
					throw;
				}
			}
			finally
			{
				if(reader != null)
				{
					reader.Close();
				}
			}

		}


		#endregion

		/// <summary>
		/// Add newChannel to list if it's new. If already exists, merging. Return -1 means no newItemCount
		/// </summary>
		/// <param name="newChannel"></param>
		/// <returns></returns>
		public int AddChannel(Rss20Channel newChannel, string pCategoryName)
		{
			int exists = this.Items.FindByUrl(newChannel.ChannelUrl);
			if(exists == -1)
			{
				#region New Channel
				// Keeps the first MaxItemsPerChannel items and removes the rest; for example, 30
				// items with a limit of 20 removes 10 starting at index 20.
				if(newChannel.Items.Count > _config.MaxItemsPerChannel)
				{
					newChannel.Items.RemoveRange(_config.MaxItemsPerChannel, newChannel.Items.Count - _config.MaxItemsPerChannel, _config);
				}
				ChannelLink info = new ChannelLink();
				info.Title = newChannel.Title;
				info.ChannelUrl = newChannel.ChannelUrl;
				info.NewItemCount = newChannel.NewItemCount;
				info.TotalItemCount = newChannel.Items.Count;
				info.PodcastShowCount = newChannel.PodcastShowCount;
				info.Category = pCategoryName;
				// Passing null as the name lets ChannelToFile choose the file name, which the link
				// keeps so later merges can find the file.
				info.ChannelFileName = SmartRssFile.ChannelToFile(newChannel, null, _config);
				this.Items.Add(info);
				// When neither option is on, PreFetchedHtml keeps its previous value.
				if(_config.AutoDownloadPoadcasts || _config.PreFetchImages)
				{
					StringBuilder sb = new StringBuilder(4096);
					for(int i = 0; i < newChannel.Items.Count; i++)
					{
						if(_config.AutoDownloadPoadcasts)
						{
							PodCast.PodcastShow show = PodCast.ShowManager.CreateNewShowFromRssItem(newChannel.Items[i]);
							if(show != null)
							{
								_showManager.AddShowToDownloadList(show);
							}
						}

						if(_config.PreFetchImages)
						{
							string des = SmartRssFile.ReadFile(_config.SubDataPath, newChannel.Items[i].DesFileName);
							// Case-insensitive test, so a description mentioning "IMG" anywhere,
							// even outside a tag, is collected.
							if(des.ToLower().IndexOf("img") >= 0)
							{	
								sb.Append(des);
							}
						}
					}
					_preFetchedHtml = sb.ToString();
				}
				// For a new channel every stored item counts as new, so this is the item count
				// after trimming.
				return newChannel.Items.Count;
				#endregion
			}
			else
			{
				// The URL is already listed, so the stored file is merged with the new data
				// instead of a second link being added.
				return MergeChannelAt(exists, newChannel);
			}
		}


		/// <summary>
		/// Shift newChannel to be the BASE of the old one.
		/// </summary>
		/// <param name="index"></param>
		/// <param name="newChannel"></param>
		/// <returns></returns>
		private int MergeChannelAt(int index, Rss20Channel newChannel)
		{
			int newItemCount = 0;
			Rss20Channel oldChannel = SmartRssFile.FileToChannel(this[index].ChannelFileName, _config);
			// The stored channel is replaced only if the new feed has no build date, is newer, or
			// the stored one never had a date; otherwise nothing is written and 0 is returned.
			if(newChannel.NoLastBuildDate ||
				(newChannel.LastBuildDate > oldChannel.LastBuildDate) ||
				(oldChannel.LastBuildDate == DateTime.MinValue))
			{
				#region Merging
				Rss20Channel tempChannel = oldChannel;
				// The new channel becomes the base, so its items come first, and stored items are
				// appended after them.
				oldChannel = newChannel;
				int j;
				for(j = 0; j < tempChannel.Items.Count; j++)
				{
					Rss20Item tempItem = tempChannel.Items[j];
					int exists = oldChannel.Items.FindIndexByGuid(tempItem.Guid);
					if(exists == -1)
					{
						// Stored items missing from the new feed (matched by Guid) are kept but no
						// longer count as new.
						tempItem.NewlyAdded = false;
						oldChannel.Items.Add(tempItem);
					}
					else
					{
						// For an item present in both, the read state carries over from the stored
						// copy, and the stored copy's description file is deleted because the new
						// item supplies its own.
						oldChannel.Items[exists].IsRead = tempItem.IsRead;
						oldChannel.Items[exists].NewlyAdded = false;
						Helper.DeleteItemDescriptionFile(_config.SubDataPath, tempItem.DesFileName);
					}
				}

				tempChannel.Items.Clear();
				tempChannel = null;

				// Trimming drops from the tail, where the appended older items sit; for example,
				// 15 new items plus 15 kept old ones with a limit of 20 removes the last 10.
				if(oldChannel.Items.Count > _config.MaxItemsPerChannel)
				{
					int remCount = oldChannel.Items.Count - _config.MaxItemsPerChannel;
					oldChannel.Items.RemoveRange(_config.MaxItemsPerChannel, remCount, _config);
				}

				#region Update Title, NewItemCount, TotalItemCount and DefaultItemExpireTime

				oldChannel.LastBuildDate = newChannel.LastBuildDate;
				// Writes the merged channel back under the link's existing file name, so the link
				// keeps pointing at the same file.
				SmartRssFile.ChannelToFile(oldChannel, this[index].ChannelFileName, _config);

				this[index].NewItemCount = oldChannel.NewItemCount;
				this[index].TotalItemCount = oldChannel.Items.Count;
				this[index].PodcastShowCount = oldChannel.PodcastShowCount;



				StringBuilder sb = new StringBuilder(4096);
				// Only items still flagged NewlyAdded, those absent from the stored copy, are
				// counted, queued as podcasts or pre-fetched.
				for(j = 0; j < oldChannel.Items.Count; j++)
				{
					Rss20Item item = oldChannel.Items[j];
					if(item.NewlyAdded)
					{
						newItemCount ++;
						if(_config.AutoDownloadPoadcasts)
						{
							PodCast.PodcastShow show = PodCast.ShowManager.CreateNewShowFromRssItem(item);
							if(show != null)
							{
								_showManager.AddShowToDownloadList(show);
							}
						}
						if(_config.PreFetchImages)
						{
							string des = SmartRssFile.ReadFile(_config.SubDataPath, item.DesFileName);
							if(des.ToLower().IndexOf("img") >= 0)
							{
								sb.Append(des);
							}
						}
						item.NewlyAdded = false;
					}
				}

				// Set on every merge, so it becomes empty when pre-fetching is off.
				_preFetchedHtml = sb.ToString();

				#endregion
				#endregion
			}
			return newItemCount;
		}


		public void RemoveChannelLink(ChannelLink pLink)
		{
			// The channel file must be read before anything is deleted, because it lists the
			// description files and show data to remove.
			Rss20Channel channel = SmartRssFile.FileToChannel(pLink.ChannelFileName, _config);
			for(int i = 0; i < channel.Items.Count; i ++)
			{
				Helper.DeleteItemDescriptionFile(_config.SubDataPath, channel.Items[i].DesFileName);

				_showManager.DeleteItemData(channel.Items[i]);
			}
			// Both the .chn file and a folder named after ChannelFileName under SubDataPath are
			// removed if present.
			if(System.IO.File.Exists(_config.SubDataPath + "\\" + pLink.ChannelFileName + ".chn"))
			{
				System.IO.File.Delete(_config.SubDataPath + "\\" + pLink.ChannelFileName + ".chn");
			}
			if(System.IO.Directory.Exists(_config.SubDataPath + "\\" + pLink.ChannelFileName))
			{
				System.IO.Directory.Delete(_config.SubDataPath + "\\" + pLink.ChannelFileName, true);
			}

			// Removes only the first link with the same URL, matched by value rather than by
			// reference.
			for(int i = 0; i < Items.Count; i ++)
			{
				if(Items[i].ChannelUrl == pLink.ChannelUrl)
				{
					Items.List.RemoveAt(i);
					return;
				}
			}

		}

		/// <summary>
		/// Matches by ChannelUrl, so a different ChannelLink object with the same URL is found as
		/// well.
		/// </summary>
		public int FindIndex(ChannelLink pLink)
		{
			for(int i = 0; i < Items.Count; i ++)
			{
				if(Items[i].ChannelUrl == pLink.ChannelUrl)
				{
					return i;
				}
			}
			return -1;
		}

		/// <summary>
		/// Loads every channel file and rewrites only those over MaxItemsPerChannel, updating their
		/// link counters; returns true if any was trimmed.
		/// </summary>
		public bool TruncateList()
		{
			bool hasLongList = false;
			for(int i = 0; i < Items.Count; i ++)
			{
				Rss20Channel channel = SmartRssFile.FileToChannel(Items[i].ChannelFileName, _config);
				if(channel.Items.Count > _config.MaxItemsPerChannel)
				{
					channel.Items.RemoveRange(_config.MaxItemsPerChannel, channel.Items.Count - _config.MaxItemsPerChannel, _config);
					SmartRssFile.ChannelToFile(channel, Items[i].ChannelFileName, _config);
					Items[i].NewItemCount = channel.NewItemCount;
					Items[i].TotalItemCount = channel.Items.Count;
					Items[i].PodcastShowCount = channel.PodcastShowCount;
					hasLongList = true;
				}
			}
			return hasLongList;

		}

		/// <summary>
		/// Downloads the channel at index and merges it through AddChannel under its current
		/// category; any exception, from network or parsing, is swallowed and reported as false,
		/// the same as finding no new items.
		/// </summary>
		public bool SilentRetrieveChannel(int index)
		{
			bool hasNewItems = false;
			try
			{
				Rss20Reader reader = new Rss20Reader(this[index].ChannelUrl);
				Rss20Channel newChannel = reader.Read();

				int newItemCount = AddChannel(newChannel, this[index].Category);

				if(newItemCount > 0)
				{
					hasNewItems = true;
				}
			}
			catch
			{
				return false;
			}

			return hasNewItems;
		}
	}


}
