/*
 * Orders channels by title with String.CompareTo for Rss20ChannelCollection.Sort.
 */
using System;
using System.Collections;

namespace SmartRss
{
	public class Rss20ChannelComparer:IComparer
	{
		int IComparer.Compare(object x, object y)
		{
			return ((Rss20Channel) x).Title.CompareTo(((Rss20Channel) y).Title);
		}
	}
}
