/*
 * Keeps a channel's items in an ArrayList ordered newest first and merges refreshed items with
 * Insert, which returns 1 for a new or changed item and 0 otherwise. Each item's description is a
 * separate file named by DesFileName under config.SubDataPath. That file is deleted when
 * RemoveRange drops the item or when a newer dated copy replaces it.
 */
using System;
using System.Collections;

namespace SmartRss
{
	public class Rss20ItemCollection
	{
		#region constructor, data member and properties
		private ArrayList _list;
		public ArrayList List
		{
			get {return _list;}
			set {_list = value;}
		}

		public void Clear()
		{
			_list.Clear();
		}

		public Rss20ItemCollection()
		{
			List = new ArrayList();
		}


		#endregion

		#region capsuling
		public Rss20Item this[int index]
		{
			get {return (Rss20Item) List[index];}
			set {List[index] = value;}
		}

		public int Add(Rss20Item value)
		{
			List.Add(value);
			// Always returns 1, not the position.
			return 1;
		}

		public int InsertAt(int pPos, Rss20Item pNewItem)
		{
			List.Insert(pPos, pNewItem);

			return 1;
		}

		public int Insert(Rss20Item newItem, SmartRssConfig config)
		{
			Rss20Item compareItem = null;
			int itemIndex = this.FindIndexByGuid(newItem.Guid);
			if (itemIndex != -1)
				compareItem = this[itemIndex];

			// Undated items go to the top; an existing one counts as changed only when its
			// description differs from the stored file, and an unchanged one keeps its read state.
			if (newItem.NoPubDate)
			{
				if (itemIndex == -1)
				{
					InsertAt(0, newItem);
					newItem.NewlyAdded = true;
					return 1;
				}
				else
				{
					List.RemoveAt(itemIndex);
					InsertAt(0, newItem);

					string str = SmartRssFile.ReadFile(config.SubDataPath, compareItem.DesFileName);
					if (newItem.Description != str)
					{
						newItem.NewlyAdded = true;
						return 1;
					}
					else
					{
						newItem.IsRead = compareItem.IsRead;
						newItem.NewlyAdded = false;
						return 0;
					}
				}
			}
			else
			{
				if (itemIndex == -1) //not in the collection
				{
					int insertPos = this.FindInsertPos(newItem.PubDate);
					newItem.NewlyAdded = true;
					return InsertAt(insertPos, newItem);
				}
				else
				{
					// An existing dated item is replaced only by a later date; otherwise nothing
					// changes and 0 is returned.
					if (newItem.PubDate > compareItem.PubDate)
					{
						Helper.DeleteItemDescriptionFile(config.SubDataPath, this[itemIndex].DesFileName);
						newItem.NewlyAdded = true;
						List.RemoveAt(itemIndex);
						InsertAt(this.FindInsertPos(newItem.PubDate), newItem);
						return 1;
					}
					else
						return 0;

				}
			}
		}

		public void RemoveRange(int index, int count, SmartRssConfig config)
		{
			// Description files are deleted before the entries are removed, while the items can
			// still be read.
			for (int i = index; i < index + count; i++)
			{
				Helper.DeleteItemDescriptionFile(config.SubDataPath, this[i].DesFileName);
			}
			List.RemoveRange(index, count);
		}

		public int Count
		{
			get {return List.Count;}
		}
		#endregion

		#region sort
		public void Sort()
		{
			Rss20ItemComparer comparer = new Rss20ItemComparer();
			this.List.Sort(comparer);
		}
		#endregion

		#region find item
		public int FindIndexByGuid(string guid)
		{
			for (int i = 0; i < List.Count; i++)
			{
				if (this[i].Guid == guid)
					return i;
			}
			return -1;
		}

		public int FindInsertPos(DateTime pDate)
		{
			// Scans from the oldest end for the last item dated at or after pDate; for example,
			// dates [10, 8, 5] with pDate 7 give 2, equal dates place the new item after them, and
			// an empty list gives 0.
			for (int i = List.Count - 1; i >= 0; i--)
			{
				if (this[i].PubDate >= pDate)
					return i+1;
			}

			return 0;
		}

		#endregion
	}
}
