/*
 * Keeps channel links in an untyped ArrayList behind typed accessors, sorts them by title through
 * ChannelLinkComparer, and finds a link by its exact feed URL.
 */
using System;
using System.Collections;


namespace SmartRss
{
	public class ChannelLinkCollection
	{
		private ArrayList _list;
		public ArrayList List
		{
			get { return _list; }
			set { _list = value; }
		}

		public ChannelLinkCollection()
		{
			List = new ArrayList();
		}

		#region IFeeds Members

		public ChannelLink this[int index]
		{
			get
			{
				// Throws InvalidCastException if anything other than a ChannelLink was put into
				// the public List.
				return (ChannelLink )List[index];
			}
			set
			{
				List[index] = value;
			}
		}

		public int Add(ChannelLink value)
		{
			return List.Add(value);
		}

		public int Count
		{
			get { return List.Count; }
		}

		public void Sort()
		{
			ChannelLinkComparer comparer = new ChannelLinkComparer();  
			List.Sort(comparer);
		}

		public void Clear()
		{
			List.Clear();
		}

		/// <summary>
		/// Returns the index of the first link whose ChannelUrl equals url exactly
		/// (case-sensitive), or -1 when none does.
		/// </summary>
		public int FindByUrl(string url)
		{
			for (int i=0; i < List.Count; i++)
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

	/// <summary>
	/// Implementing a Comparer class is the preferred way to sort
	/// items when multiple comparison points exist
	/// </summary>
	public class ChannelLinkComparer : IComparer 
	{
		#region IComparer Members

		int IComparer.Compare(object x, object y)
		{
			// Culture-aware ordering by Title; a null Title on x throws NullReferenceException.
			return ((ChannelLink)x).Title.CompareTo(((ChannelLink)y).Title);
		}

		#endregion
	}
}
