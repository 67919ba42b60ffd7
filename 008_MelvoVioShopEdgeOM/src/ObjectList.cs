using System;
using System.Collections;
using System.Xml.Serialization;

namespace MelvoVio.ShopEdge.OM
{
	/// <summary>
	/// Untyped list wrapper; subclasses add a typed indexer that casts on read, so a wrong object
	/// type only fails when read back.
	/// </summary>
	public class ObjectList : ICollection
	{
		private ArrayList objects;

		[XmlIgnore]
		public int Count
		{
			get
			{
				return objects.Count;
			}
		}
		
		[XmlIgnore]
		public bool IsSynchronized
		{
			get
			{
				return objects.IsSynchronized;
			}
		}

		[XmlIgnore]
		public object SyncRoot
		{
			get
			{
				return objects.SyncRoot;
			}
		}

		/// <summary>
		/// Protected so that derived lists expose their own typed indexer instead.
		/// </summary>
		protected object this[int index]
		{
			get
			{
				return objects[index];
			}
			set
			{
				objects[index] = value;
			}
		} // end set Item

		public ObjectList() : this(new ArrayList())
		{
		} // end default constructor

		/// <summary>
		/// Wraps the given list without copying it, so later changes through either reference are
		/// seen by both.
		/// </summary>
		public ObjectList(ArrayList objects)
		{
			this.objects = objects;
		} // end parameterized constructor

		public void Add(object obj)
		{
			objects.Add(obj);
		} // end method Add

		public void Remove(object obj)
		{
			objects.Remove(obj);
		} // end method Remove

		public void RemoveAt(int index)
		{
			objects.RemoveAt(index);
		} // end method RemoveAt

		public void Clear()
		{
			objects.Clear();
		} // end method Clear

		// method to return a default IEnumerator for enumerating 
		// objects sequentially
		public IEnumerator GetEnumerator()
		{
			return objects.GetEnumerator();
		} // end method GetEnumerator

		public void CopyTo(System.Array array, int index)
		{
			objects.CopyTo(array, index);
		}
	} // end class ObjectList
} // end namespace OM
