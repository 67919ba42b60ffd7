namespace SmartRss
{
	/// <summary>
	/// One subscription: where the feed is, which .chn file holds it, its counts and its category.
	/// </summary>
	public class ChannelLink
	{
		private string _title = "";
		private string _channelUrl = "";
		private string _channelFileName = "";
		private string _category = "Un-Categorized";

		public string Title
		{
			get { return _title; }
			set { _title = value == null ? "" : value; }
		}

		public string ChannelUrl
		{
			get { return _channelUrl; }
			set { _channelUrl = value; }
		}

		public string ChannelFileName
		{
			get { return _channelFileName; }
			set { _channelFileName = value; }
		}

		/// <summary>
		/// A channel without a category is in "Un-Categorized".
		/// </summary>
		public string Category
		{
			get { return _category; }
			set { _category = (value == null || value == "") ? "Un-Categorized" : value; }
		}

		public int NewItemCount;
		public int TotalItemCount;
		public int PodcastShowCount;
	}
}
