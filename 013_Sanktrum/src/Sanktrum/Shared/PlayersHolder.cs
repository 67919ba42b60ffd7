/*
 * Caches PlayerInfo records in a list sorted by UID and asks the server for players it lacks or
 * holds outdated. The reqs list records ids already asked for, so repeated checks send only one
 * request per id until RemoveRequest clears it. Adding a player also copies its name onto matching
 * units. Save and Load store the cache as fixed-size records in one file.
 */
using System;
using System.Collections;
using System.Drawing;
using System.IO;
using Sanktrum.TransmitTypes;
using Sanktrum.TCP;

namespace Sanktrum.Shared
{
	public class PlayersHolder
	{
		public ArrayList list = null;
		ArrayList reqs = null;

		public PlayersHolder()
		{
			list = new ArrayList();
			reqs = new ArrayList();
		}

		void SendRequest(uint i)
		{
			// Id 0 is never requested.
			if(i > 0)
			{
				reqs.Add(new PReq(i));
				reqs.Sort();
				CTCPCmd tc = new CTCPCmd(TCP_CMD.CMD_PLAYER_REQUEST);
				tc.SetP(1, i);

				SH.tcp.Post(tc);
			}
		}

		public void RemoveRequest(uint u)
		{
			int pos = reqs.BinarySearch(0,reqs.Count,new PReq(u),null);

			if(pos >= 0)
			{
				reqs.RemoveAt(pos);
				reqs.Sort();
			}
		}

		/// <summary>
		/// Returns the cached record, which may be null, and sends a request when none is cached,
		/// or when a nonzero timestamp differs from the cached one. A timestamp of 0 never triggers
		/// a refresh of a record already cached.
		/// </summary>
		public PlayerInfo CheckPlayerInfo(uint ui, byte timestamp)
		{
			Unit u = new Unit();
			u.id_tbl_player = ui;
			u.timestamp = timestamp;
			return CheckPlayerInfo(u);
		}
		public PlayerInfo CheckPlayerInfo(Unit u)
		{
			PlayerInfo pi = this[u.id_tbl_player];
			if(pi == null)
			{
				int pos = reqs.BinarySearch(0,reqs.Count,new PReq(u.id_tbl_player),null);
				if(pos < 0)
					SendRequest(u.id_tbl_player);
			}
			else if(u.timestamp != 0)
				if(pi.timestamp != u.timestamp)
				{
					int pos = reqs.BinarySearch(0,reqs.Count,new PReq(u.id_tbl_player),null);
					if(pos < 0)
						SendRequest(u.id_tbl_player);
				}
			return pi;
		}

		private int GetPos(uint id)
		{
			PlayerInfo u = new PlayerInfo();
			u.UID = id;
			return GetPos(u);
		}
		private int GetPos(PlayerInfo u)
		{
			return list.BinarySearch(0,list.Count,u,null);
		}

		public void Add(PlayerInfo u)
		{
			// Any earlier record with the same UID is replaced rather than duplicated.
			Remove(u);
			list.Add(u);
			list.Sort();

			// search' em all
			foreach(Unit un in SH.Units.ulist)
			{
				if(un.id_tbl_player == u.UID)
				{
					un.owner = u.name;
				}
			}
		}

		public void Remove(uint ui)
		{
			PlayerInfo u1 = new PlayerInfo();
			u1.UID = ui;
			Remove(u1);
		}

		public void Remove(PlayerInfo u)
		{
			int pos = GetPos(u);
			if(pos >= 0)
			{
				list.RemoveAt(pos);
				list.Sort();
			}
		}

		public PlayerInfo this[uint id]
		{
			get
			{
				int pos = GetPos(id);
				if(pos >= 0)
				{
					return (PlayerInfo) list[pos];
				}
				return null;
			}
		}

		public void Save()
		{
			Directory.CreateDirectory(SH.PartyPath);
			try
			{
				using(FileStream fs = new FileStream(SH.PartyPath + @"\sanktrum.pl", FileMode.Create))
				{
					foreach(PlayerInfo c in list)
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
				using(FileStream fs = new FileStream(SH.PartyPath + @"\sanktrum.pl", FileMode.Open))
				{
					PlayerInfo c = new PlayerInfo();
					byte[] dat = new byte[c.Size];
					// Each record goes through Add, so a repeated UID in the file keeps the last
					// one read. A short read ends the loop, and exceptions are swallowed.
					while(fs.Read(dat, 0, c.Size) == c.Size)
					{
						PlayerInfo c1 = new PlayerInfo();
						c1.Parse(dat);
						Add(c1);
					}
				}
			}
			catch{}
		}
	}

	/// <summary>
	/// A pending request that orders only by id, so the reqs list can be binary searched.
	/// </summary>
	public class PReq : IComparable
	{
		public PReq(uint i)
		{
			id = i;
		}
		public uint id;

		public int CompareTo(object obj)
		{
			PReq o = (PReq)obj;
			if (id < o.id) return -1;
			if (id > o.id) return 1;
			return 0;
		}
	}
}
