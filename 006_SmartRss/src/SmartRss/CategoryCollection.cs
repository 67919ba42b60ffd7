/*
 * Keeps Category objects in an ArrayList; FindByName scans it in stored order, and Sort orders it
 * by name, ignoring case.
 */
using System.Collections;

namespace SmartRss
{
	/// <summary>
	/// Categories, sorted by name.
	/// </summary>
	public class CategoryCollection
	{
		private ArrayList _list = new ArrayList();

		public Category this[int index]
		{
			get { return (Category)_list[index]; }
		}

		public int Count
		{
			get { return _list.Count; }
		}

		public int Add(Category cat)
		{
			return _list.Add(cat);
		}

		/// <summary>
		/// Linear scan by exact, case-sensitive name: the first match wins, and -1 means no
		/// category has that name.
		/// </summary>
		public int FindByName(string name)
		{
			for (int i = 0; i < _list.Count; i++)
			{
				if (this[i].CategoryName == name)
				{
					return i;
				}
			}
			return -1;
		}

		public void Sort()
		{
			_list.Sort(new CategoryComparer());
		}

		private class CategoryComparer : IComparer
		{
			public int Compare(object x, object y)
			{
				return string.Compare(((Category)x).CategoryName, ((Category)y).CategoryName, true);
			}
		}
	}
}
