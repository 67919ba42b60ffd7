/*
 * Typed wrapper over an ArrayList of PodcastShow, with lookup by URL and a newest-first sort.
 */
using System;
using System.Collections;

namespace SmartRss.PodCast
{
	public class PodcastShowCollection
	{
		#region field
		private ArrayList _list;
		#endregion
		
		#region property
		/// <summary>
		/// Returns the underlying list itself, so changes made through it appear in this
		/// collection.
		/// </summary>
		public ArrayList List
		{
			get
			{
				return this._list;
			}
			set
			{
				this._list=value;
			}
		}
		#endregion
		
		#region ctor
		public PodcastShowCollection()
		{
			this._list=new ArrayList();
		}
		#endregion

		#region ArrayList Element
		public PodcastShow this[int index] 
		{				
			get 
			{
				return (PodcastShow)this._list[index];
			}				
			set 
			{					
				this._list[index] = value;				
			}			
		}

		public int Add(PodcastShow value) 
		{				
			return this._list.Add(value); 
		}			

		public void RemoveAt(int index) 
		{				
			this._list.RemoveAt(index);	
		}

		public int Count
		{
			get
			{
				return this._list.Count;
			}
		}
		#endregion
		
		public void Sort()		
		{
			PodcastShowComparer pComparer=new PodcastShowComparer();
			this.List.Sort(pComparer);
		}

		/// <summary>
		/// Linear scan that returns the first matching index, or -1 when nothing matches.
		/// </summary>
		public int FindByUrl(string url)
		{
			for(int i=0;i<this._list.Count;i++)
			{
				if(this[i].Url==url)
				{
					return i;
				}
			}
			return -1;
		}
		

	}
	/// <summary>
	/// Later ShowDate sorts first; equal dates are ordered by Title.CompareTo.
	/// </summary>
	public class PodcastShowComparer : IComparer
	{
		#region IComparer Members

		int IComparer.Compare(object x, object y)
		{
			if(((PodcastShow)x).ShowDate==((PodcastShow)y).ShowDate)
			{
				return ((PodcastShow)x).Title.CompareTo(((PodcastShow)y).Title);
			}
			if(((PodcastShow)x).ShowDate>((PodcastShow)y).ShowDate) 
			{
				return -1;
			}
			else
			{
				return 1;
			}
		}

		#endregion
	}

}
