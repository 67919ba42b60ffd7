/*
 * Records artefacts lying on the ground, grouped per map cell. Each ArtefactHolder gathers the
 * artefacts of one cell and is ordered by x, then y. GroundArtefacts keeps the holders in a list
 * sorted for binary search, plus a bool grid so cells can be tested without a search. Add, Clear
 * and the lookups all take the shared SH.L lock.
 */
using System;
using System.Collections;
using Sanktrum.TransmitTypes;
using Sanktrum.TCP;

namespace Sanktrum.Shared
{
	public class ArtefactHolder : IComparable
	{
		ArrayList list;

		public ushort x=0;
		public ushort y=0;

		public ArtefactHolder()
		{
			list = new ArrayList();
		}

		public void Add(Artefact a)
		{
			list.Add(a);
		}

		public int Count
		{
			get
			{
				return list.Count;
			}
		}

		public object[] GetObjects()
		{
			return list.ToArray();
		}

		/// <summary>
		/// Orders by x and then by y, so the holder at (1,9) sorts before the one at (2,0).
		/// </summary>
		public int CompareTo(object obj)
		{
			ArtefactHolder u1 = (ArtefactHolder) obj;
			if(x < u1.x) return -1;
			if(x > u1.x) return  1;
			if(x == u1.x)
			{
				if(y < u1.y) return -1;
				if(y > u1.y) return  1;
			}
			return 0;
		}
	}


	public class GroundArtefacts
	{
		ArrayList list = null;

		bool[,] arts = null;

		public GroundArtefacts(ushort size_x, ushort size_y)
		{
			lock(SH.L)
			{
				list = new ArrayList();
				arts = new bool[size_x,size_y];
			}
		}

		/// <summary>
		/// Searches with a probe holder built from the coordinates, which works only because every
		/// insertion re-sorts the list.
		/// </summary>
		ArtefactHolder Find(ushort x, ushort y)
		{
			lock(SH.L)
			{
				ArtefactHolder ah = new ArtefactHolder();
				ah.x = x;
				ah.y = y;
				int pos = list.BinarySearch(0,list.Count,ah,null);
				if(pos >= 0)
				{
					return (ArtefactHolder)list[pos];
				}
			}
			return null;
		}

		public bool this[ushort x, ushort y]
		{
			get
			{
				bool result;
				lock(SH.L)
				{
					result = arts[x,y];
				}
				return result;
			}
		}

		public void Clear(ushort x, ushort y)
		{
			lock(SH.L)
			{
				ArtefactHolder AH = Find(x,y);
				if(AH != null)
				{
					list.Remove(AH);
					list.Sort();
				}

				arts[x,y] = false;
			}
		}

		public ArtefactHolder Get(ushort x, ushort y)
		{
			return Find(x,y);
		}

		public int Count
		{
			get 
			{
				int r;
				lock(SH.L)
				{
					r = list.Count;
				}
				return r;
			}
		}

		/// <summary>
		/// Drops both stores rather than emptying them. Any later call that reaches them fails
		/// until a new instance is made.
		/// </summary>
		public void Clear()
		{
			lock(SH.L)
			{
				list = null;
				arts = null;
			}
		}

		public void Add(Artefact a)
		{
			// Find takes SH.L itself. The lock is re-entrant, so the search could also run inside
			// the block below.
			ArtefactHolder AH = Find(a.x, a.y);

			lock(SH.L)
			{
				if(AH == null)
				{
					AH = new ArtefactHolder();
					AH.x = a.x;
					AH.y = a.y;
					list.Add(AH);
					list.Sort();
				}
				AH.Add(a);
				arts[a.x,a.y] = true;
			}
		}
	}
}
