/*
 * Holds the rows of an owner-drawn list in an ArrayList that callers reach only through typed
 * members: the indexer casts each entry back, Add returns the new row's position, and Sort
 * reorders the rows in place.
 */
using System.Collections;

namespace MilaRa.Windows.Forms
{
    /// <summary>
    /// The rows of an OwnerDrawnList, in display order.
    /// </summary>
    public class OwnerDrawnListItemCollection
    {
        private ArrayList list = new ArrayList();

        public OwnerDrawnListItem this[int index]
        {
            get { return (OwnerDrawnListItem)list[index]; }
        }

        public int Count
        {
            get { return list.Count; }
        }

        /// <summary>
        /// The returned index is the row's position, which is the Count before the add.
        /// </summary>
        public int Add(OwnerDrawnListItem item)
        {
            return list.Add(item);
        }

        public void Clear()
        {
            list.Clear();
        }

        public void RemoveAt(int index)
        {
            list.RemoveAt(index);
        }

        /// <summary>
        /// The comparer receives OwnerDrawnListItem objects.
        /// </summary>
        public void Sort(IComparer comparer)
        {
            list.Sort(comparer);
        }
    }
}
