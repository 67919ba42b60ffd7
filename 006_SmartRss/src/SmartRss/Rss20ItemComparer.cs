/*
 * Orders items newest first and breaks ties by ascending title; for example, same-dated items "b"
 * and "a" sort as "a", "b".
 */
using System;
using System.Collections;

namespace SmartRss
{
	public class Rss20ItemComparer:IComparer
	{
		int IComparer.Compare(object x, object y)
		{
			if (((Rss20Item) x).PubDate == ((Rss20Item) y).PubDate)
				return ((Rss20Item) x).Title.CompareTo(((Rss20Item) y).Title);
			else if (((Rss20Item) x).PubDate > ((Rss20Item) y).PubDate)
				return -1;
			else
				return 1;
		}
	}
}
