/*
 * Holds one parsed channel: its descriptive fields, its items, and two counts that are derived
 * from those items on every read.
 */
using System;

namespace SmartRss
{
	public class Rss20Channel
	{
		#region constructor, data members and properties

		private string _title = String.Empty;
		public string Title
		{
			get {return _title;}
			set {_title = value;}
		}

		private string _link = String.Empty;
		public string Link
		{
			get {return _link;}
			set {_link = value;}
		}

		
		private string _webMaster = String.Empty;
		public string WebMaster
		{
			get {return _webMaster;}
			set {_webMaster = value;}
		}

		/// <summary>
		/// This stays at DateTime.MinValue until a date is parsed; Rss20ChannelReader treats that
		/// value as no date.
		/// </summary>
		private DateTime _lastBuildDate; 
		public DateTime LastBuildDate
		{
			get  {return _lastBuildDate;}
			set  {_lastBuildDate = value;}
		}

		private bool _noLastBuildDate = false;
		public bool NoLastBuildDate
		{
			get  {return _noLastBuildDate;}
			set  {_noLastBuildDate = value;}
		}

		private Rss20ItemCollection _items = new Rss20ItemCollection();
		public Rss20ItemCollection Items
		{
			get {return _items;}
			set {_items = value;}
		}

		private string _channelUrl = String.Empty;
		public string ChannelUrl
		{
			get {return _channelUrl;}
			set {_channelUrl = value;}
		}

		private int _newItemCount;
		public int NewItemCount
		{
			get
			{
				// The count is recomputed on every get, so a value assigned through the setter is
				// replaced by the next read; for example, three items with one already read give
				// 2.
				_newItemCount = 0;
				for (int i = 0; i < Items.Count; i++)
				{
					if (!Items[i].IsRead)
					{
						_newItemCount ++;
					}
				}
				return _newItemCount;
			}
			set {_newItemCount = value;}
		}

		protected int _podcastShowCount = 0;
		public int PodcastShowCount
		{
			get 
			{
				_podcastShowCount = 0;
				for (int i = 0; i < _items.Count; i++)
				{
					// Only enclosures whose type is exactly "audio/mpeg" count, and the comparison
					// is case-sensitive.
					if (_items[i].Enclosure != null && _items[i].Enclosure.Type == "audio/mpeg")
						_podcastShowCount ++;
				}
				return _podcastShowCount;
			}
		}

		#endregion

		#region constructor
		public Rss20Channel()
		{

		}
		#endregion
	}
}
