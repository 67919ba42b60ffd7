namespace SmartRss
{
	/// <summary>
	/// A category with the sums of its channels' counts (built by Feeds2.Categories).
	/// </summary>
	public class Category
	{
		public string CategoryName;
		public int ChannelCount;
		public int NewItemCount;
		public int TotalItemCount;

		public Category(string name)
		{
			CategoryName = name;
		}
	}
}
