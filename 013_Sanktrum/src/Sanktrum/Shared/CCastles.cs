/*
 * Tracks castles on the map in two places that the indexer setter keeps in step: a list of Castle
 * objects, sorted after every change, and a grid holding one uint per cell. A castle of type 5
 * covers a 3x3 block. Its centre cell holds its id, and the eight cells around it hold markers 1
 * to 9 in row order, skipping 5. Reading any cell follows its marker back to the centre. Save
 * writes each castle's bytes back to back into one file, and Load reads them as fixed-size records
 * through the same setter.
 */
using System;
using System.Collections;
using System.Drawing;
using System.IO;
using Sanktrum.TransmitTypes;
using Sanktrum.TCP;

namespace Sanktrum.Shared
{
	public class CCastles
	{

		ushort size_x=10,size_y=10;
		uint[,] cst = null;
		ArrayList clist = null;

	
		protected void Init(ushort x, ushort y)
		{
			cst = new uint[x,y];
			clist = new ArrayList();
			size_x=x;
			size_y=y;
		}

		public void ChangeOwnerName()
		{
			lock(SH.L)
			{
				foreach(Castle u in clist)
				{
					if(u.id_tbl_players == SH.UID)
					{
						u.owner = SH.PlayerName;
					}
				}
			}
		}

		public CCastles(ushort x, ushort y)
		{
			Init(x,y);
		}

		/// <summary>
		/// Builds a probe Castle that carries only the id. The binary search finds the entry only
		/// if the list is sorted and Castle's ordering is decided by id.
		/// </summary>
		private int GetPos(uint id)
		{
			Castle u = new Castle();
			u.id = id;
			return GetPos(u);
		}
		private int GetPos(Castle u)
		{
			return clist.BinarySearch(0,clist.Count,u,null);
		}

		public void Add(Castle u)
		{
			this[u.x,u.y] = u;
		}

		private void Remove(uint ui)
		{
			if(ui > 10)
			{
				Castle u1 = new Castle();
				u1.id = ui;
				Remove(u1);
			}
		}

		/// <summary>
		/// Clears the cells using the stored castle's position and type rather than the argument's,
		/// so a probe holding only an id is enough.
		/// </summary>
		private void Remove(Castle u)
		{
			int pos = GetPos(u);
			if(pos >= 0)
			{
				Castle ul = (Castle)clist[pos];
				clist.RemoveAt(pos);
				clist.Sort();
				if(ul.type == 5)
				{
					for(int i = ul.y - 1; i <= ul.y + 1; i++)
						for(int j = ul.x - 1; j <= ul.x + 1; j++)
							cst[j,i] = 0;
				}
				else
					cst[ul.x,ul.y] = 0;
			}
		}

		public void Save()
		{
			Directory.CreateDirectory(SH.PartyPath);
			try
			{
				using(FileStream fs = new FileStream(SH.PartyPath + @"\sanktrum.cs", FileMode.Create))
				{
					foreach(Castle c in clist)
					{
						byte[] dat = c.ToData();
						fs.Write(dat, 0, dat.Length);
					}
				}
			}
			catch{}
		}

		public void Load()
		{
			try
			{
				Directory.CreateDirectory(SH.PartyPath);
				using(FileStream fs = new FileStream(SH.PartyPath + @"\sanktrum.cs", FileMode.Open))
				{
					Castle c = new Castle();
					byte[] dat = new byte[c.Size];
					// A short read ends the loop, so a trailing partial record is ignored. Any
					// exception is swallowed, and castles parsed before it stay loaded.
					while(fs.Read(dat, 0, c.Size) == c.Size)
					{
						c.Parse(dat);
						// One Castle is reused for parsing, so each entry must be stored as a
						// Clone.
						this[c.x,c.y] = (Castle)c.Clone();
					}
				}
			}
			catch{}
		}

		public Castle this[ushort x, ushort y]
		{
			get
			{
				uint id = 0;
				if(cst[x,y] != 0)
				{
					id = cst[x,y];
					uint lid = 0;
					// Values below 10 are markers. Each case steps from the marker to the centre:
					// marker 1 sits at (x-1,y-1), so the centre is cst[x+1,y+1].
					if(id < 10)
					{
						switch(id)
						{
							case 1 : lid = cst[x+1,y+1]; break;
							case 2 : lid = cst[x,y+1]; break;
							case 3 : lid = cst[x-1,y+1]; break;
							case 4 : lid = cst[x+1,y]; break;
							case 5 : lid = cst[x,y]; break;
							case 6 : lid = cst[x-1,y]; break;
							case 7 : lid = cst[x+1,y-1]; break;
							case 8 : lid = cst[x,y-1]; break;
							case 9 : lid = cst[x-1,y-1]; break;
							case 10 : lid = cst[x,y]; break;
						}
					}
					else
						lid = id;

					int pos = GetPos(lid);
					if(pos>=0)
					{
						Castle u1 = (Castle) clist[pos];
						// A marker hit returns a clone whose type is the marker number, so the
						// stored castle keeps type 5.
						if(id < 10)
						{
							u1 = (Castle)u1.Clone();
							u1.type = (byte)id;
						}
						return u1;
					}
				}
				return null;
			}
			set
			{
				// Removing the same id first clears any earlier placement, so re-adding a castle
				// leaves no stale cells.
				Remove(value);

				byte num = 1;
				if(value.type == 5)
				{
					for(int i = value.y - 1; i <= value.y + 1; i ++)
						for(int j = value.x - 1; j <= value.x + 1; j ++)
						{
							if(num != 5)
								cst[j,i] = num;
							else
								cst[j,i] = value.id;
							num ++;
						}
				}
				else
					cst[value.x,value.y] = value.id;

				clist.Add(value);
				clist.Sort();
			}
		}

	}
}
