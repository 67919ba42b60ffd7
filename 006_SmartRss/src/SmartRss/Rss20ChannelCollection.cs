/*
 * Wraps an ArrayList of Rss20Channel with typed access, title sorting through
 * Rss20ChannelComparer, and lookup by channel URL.
 */
using System;
using System.Collections;

namespace SmartRss
{
	public class Rss20ChannelCollection
	{
		private ArrayList _list;
		public ArrayList List 
		{
			get {return _list;}
			set {_list = value;}
		}

		#region contructor
		
		public Rss20ChannelCollection()
		{
			List = new ArrayList();
		}
		#endregion

		#region capsuling
		public Rss20Channel this[int index]
		{
			get {return (Rss20Channel) List[index];}
			set {List[index] = value;}
		}

		public int Add(Rss20Channel value)
		{
			// Returns the index at which the channel was added.
			return List.Add(value);
		}

		public int Count
		{
			get {return List.Count;}
		}
		#endregion

		#region sort channel
		public void Sort()
		{
			Rss20ChannelComparer comparer = new Rss20ChannelComparer();
			this.List.Sort(comparer);
		}
		#endregion

		#region find channel
		public int FindByUrl(string url)
		{
			// Returns the first exact, case-sensitive URL match, or -1 when there is none.
			for (int i = 0; i < List.Count; i++)
			{
				if (this[i].ChannelUrl == url)
				{
					return i;
				}
			}

			return -1;
		}
		#endregion
	}
}
