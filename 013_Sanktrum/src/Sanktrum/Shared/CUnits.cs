/*
 * Holds the map's units as a grid of unit ids plus a list of Unit objects sorted for binary search
 * by id, and drives unit selection and movement orders. FindPath is a three-state click handler.
 * The first click on an own unit selects it (Ready). A click elsewhere plots a path (ReadyToGo). A
 * click on the path's end point calls MoveUnit, which sends a move command over TCP. CopyPaste
 * applies a move step: it relocates the unit, updates fog and consumes one queued path point. Grid
 * and list reads and writes are guarded by the shared SH.L lock.
 */
using System;
using System.Collections;
using System.Drawing;
using Sanktrum.TransmitTypes;
using Sanktrum.TCP;

namespace Sanktrum.Shared
{
	public class CUnits
	{
		public enum Spec : int
		{
			SPEC					= 0x05,

			SPECV1					= 0x06,
			SPECV2					= 0x07,
			SPECV3					= 0x0d,
			SPEC_VS_ARMOUR	= 0x0e,
			SPECV4					= 0x0f,

			SPEC_FOOT				= 0x01,
			SPEC_HORSE			= 0x02,
			SPEC_RANGED			= 0x04,
			SPEC_FIRST_STRIKE	= 0x08,
			SPEC_DAMAGE_WALLS	= 0x10,
			SPEC_NEGATE_FIRST_STRIKE = 0x20,
			SPEC_SHADOW			= 0x40,
			SPEC_ABILITY		= 0x80,

			SPECV3_ARMOURED	= 0x01,
			SPECV3_PIERCING	= 0x02,
			SPECV3_UNDETECTABLE		= 0x04,
		}
		public enum EPathStatus
		{
			Empty = 0,
			Ready = 1,
			ReadyToGo = 2,
		}
		public enum EUnitsScrollParam
		{
			None = 0,
			AllUnits = 1,
			OnlyYourUnits = 2,
			OnlyYourReadyUnits = 3,
		}
		EPathStatus _PathStatus = EPathStatus.Empty;
		public EPathStatus PathStatus
		{
			get
			{
				return _PathStatus;
			}
		}

		/// <summary>
		/// Cycles ListIdx by delta, wrapping at both ends, until it reaches a unit that passes
		/// SH.UnitsScrollParam or comes back to the start. With 4 units, ListIdx 3 and delta 1, the
		/// index wraps to 0. Because the loop can stop at the start without a match, the filter is
		/// tested again before acting.
		/// </summary>
		public void Scroll(int delta)
		{
			int locstart = ListIdx;
			// Clamps the start so the loop's stop test can still be reached when the list has
			// shrunk below ListIdx.
			if(locstart >= ulist.Count) locstart = ulist.Count - 1;
			Unit u = null;

			if(ulist.Count > 0)
			do
			{
				ListIdx += delta;
				if(ListIdx < 0) ListIdx = ulist.Count - 1;
				if(ListIdx >= ulist.Count) ListIdx = 0;

				u = (Unit) ulist[ListIdx];

				if(ListIdx == locstart || SH.UnitsScrollParam == 
					CUnits.EUnitsScrollParam.AllUnits)
					break;
				if(SH.UnitsScrollParam == EUnitsScrollParam.OnlyYourUnits)
					if(u.id_tbl_player == SH.UID) break;
				if(SH.UnitsScrollParam == EUnitsScrollParam.OnlyYourReadyUnits)
					if(u.id_tbl_player == SH.UID && u.turns_real > 0 &&
						!u.sentry && !u.csentry && u.build_time_remains == 0)
						break;
			}
			while(true);

			if(u != null)
			{
				if(SH.UnitsScrollParam == EUnitsScrollParam.AllUnits ||
					(u.id_tbl_player == SH.UID && 
						(SH.UnitsScrollParam == EUnitsScrollParam.OnlyYourUnits
						 || SH.UnitsScrollParam == EUnitsScrollParam.OnlyYourReadyUnits)
					)
				  )
				{
					// With an empty path state, this call selects the unit at u.x,u.y.
					SH.Units.FindPath(SH.SEL_X, SH.SEL_Y, u.x, u.y);
					SH.CenterTo(u.x, u.y);
					SH.Post(SH.State.Redraw);
				}
			}
		}

		ushort ux = 0;
		ushort uy = 0;
		uint uid = 0;
		Point LastPoint = new Point();

		ushort size_x=10,size_y=10;
		uint[,] units = null;
		protected int ListIdx = 0;
		public ArrayList ulist = null;
		
		public CUnits(ushort x, ushort y)
		{
			units = new uint[x,y];
			ulist = new ArrayList();
			size_x=x;
			size_y=y;
			ListIdx=0;
			_PathStatus = EPathStatus.Empty;
		}

		public bool UnitExists(ushort x, ushort y)
		{
			if(units[x,y] == 0) return false;
			return true;
		}
		
		private int GetPos(uint id)
		{
			Unit u = new Unit();
			u.id = id;
			return GetPos(u);
		}
		private int GetPos(Unit u)
		{
			return ulist.BinarySearch(0,ulist.Count,u,null);
		}

		public void Add(Unit u)
		{
			this[u.x,u.y] = u;
		}

		public void Remove(uint ui)
		{
			Unit u = new Unit();
			u.id = ui;
			Remove(u);
		}

		public void Remove(Unit u)
		{
			lock(SH.L)
			{
				int pos = GetPos(u);
				if(pos >= 0)
				{
					Unit ul = (Unit)ulist[pos];
					units[ul.x,ul.y] = 0;
					ulist.RemoveAt(pos);
					ulist.Sort();
				}
			}
		}

		/// <summary>
		/// Cuts a moving unit's queue down to its first pending point and returns the same queue.
		/// Otherwise it returns null, so callers that assign the result clear the path of a unit
		/// that is not moving.
		/// </summary>
		Queue SavePath(Unit u)
		{
			if(u.moving && u.path.Count > 0)
			{
				Point p = (Point) u.path.Dequeue();
				while(u.path.Count > 0)
					u.path.Dequeue();

				u.path.Enqueue(p);
				return u.path;
			}
			return null;
		}

		public void ChangeOwnerName()
		{
			lock(SH.L)
			{
				foreach(Unit u in ulist)
				{
					if(u.id_tbl_player == SH.UID)
					{
						u.owner = SH.PlayerName;
					}
				}
			}
		}

		public void FindPath(ushort ox, ushort oy, ushort x, ushort y)
		{
			switch(PathStatus)
			{
				case EPathStatus.Empty:
				{
					// The unit is read through SH.Units, not this, at the clicked cell.
					Unit u = SH.Units[x,y];
					if(u != null)
					{
						if(u.id_tbl_player == SH.UID)
						{
							_PathStatus = EPathStatus.Ready;

							ux = u.x;
							uy = u.y;
							uid = u.id;

							u.path = SavePath(u);
						}
						SH.PlaySound("select.wav");
					}
					break;
				}
				case EPathStatus.Ready:
				{
					// A click on the origin cell cancels the selection and trims the unit's path.
					if(ox != x || oy != y)
					{
						Unit u1 = this[x,y];
						if(u1 != null && u1.id != uid)
						{
							// double selection - replace unit
							if(u1.id_tbl_player == SH.UID)
							{
								ux = u1.x;
								uy = u1.y;
								uid = u1.id;

								SH.PlaySound("select.wav");
							}
							else
								u1 = this[ox,oy];
						}
						else
							u1 = this[ox,oy];

						ushort u1x = ux;
						ushort u1y = uy;
						if(u1 != null && u1.id_tbl_player == SH.UID)
						{
							SH.SEL_X = ux;
							SH.SEL_Y = uy;
							if(u1x != x || u1y != y)
							{
								Point p;

								byte turns = u1.turns_real;
								u1.path = SavePath(u1);
								if(u1.path == null) u1.path = new Queue();
								// A step already under way is kept as the start, and it costs one
								// turn.
								if(u1.path.Count > 0)
								{
									p = (Point) u1.path.Peek();
									u1x = (ushort) p.X;
									u1y = (ushort) p.Y;
									turns --;
								}

								p = new Point(0,0);
								SH.PlaySound("click_silent.wav");
								// Each step moves one cell on both axes at once, so diagonals come
								// first, and at most the remaining turns are spent. From (2,2) to
								// (5,3) with 3 turns, the steps are (3,3), (4,3), (5,3). With 2
								// turns the plan stops at (4,3), and that cell becomes the point
								// that must be clicked to confirm. With no turns left, LastPoint
								// is (0,0).
								while((u1x != x || u1y != y) && turns > 0)
								{
									if(u1x < x) u1x ++;
									if(u1x > x) u1x --;
									if(u1y < y) u1y ++;
									if(u1y > y) u1y --;

									p = new Point(u1x,u1y);
									u1.path.Enqueue(p);
									turns --;
								}
								LastPoint = p;
								_PathStatus = EPathStatus.ReadyToGo;
								break;
							}
						}
						else if(u1 == null)
						{
							_PathStatus = EPathStatus.Empty;
							break;
						}
					}
					else
					{
						_PathStatus = EPathStatus.Empty;
						Unit u = this[x,y];
						if(u != null)
						{
							u.path = SavePath(u);
						}
					}
					break;
				}
				case EPathStatus.ReadyToGo:
				{
					// Confirmation needs a click on LastPoint exactly. Any other cell replans from
					// the Ready state.
					if(LastPoint.X != x || LastPoint.Y != y)
					{
						_PathStatus = EPathStatus.Ready;
						goto case EPathStatus.Ready;
					}
					_PathStatus = EPathStatus.Empty;
					SH.SEL_X = ux;
					SH.SEL_Y = uy;
					MoveUnit(ux,uy);

					Unit u = this[ux,uy];

					if(u != null)
					{
						switch(u.type)
						{
							case Unit.Type.UNIT_LIGHT_CAVALRY :
								SH.PlaySound("cw.wav");
								return;
							case Unit.Type.UNIT_HEAVY_CAVALRY :
								SH.PlaySound("hcw.wav");
								return;
							case Unit.Type.UNIT_CATAPULT :
								SH.PlaySound("am.wav");
								return;
							case Unit.Type.UNIT_HORSE_ARBALESTER :
								SH.PlaySound("cw.wav");
								return;
							case Unit.Type.UNIT_ASSASIN :
							case Unit.Type.UNIT_SCOUT :
							case Unit.Type.UNIT_SABOTEUR :
							case Unit.Type.UNIT_SAPPER :
								SH.PlaySound("uw.wav");
								return;
						}

						SH.PlaySound("iw.wav");
					}
					break;
				}
			}
		}

		public void CopyPaste(ushort sx, ushort sy, ushort dx, ushort dy)
		{
			Unit u = this[sx,sy];
			if(u!=null)
			{
				SH.SetFog(sx,sy,u.rov,-1);

				Remove(u);
				u.x = dx;
				u.y = dy;
				u.terrain = SH.GetTerrain(dx, dy);
				Add(u);

				SH.SetFog(dx,dy,u.rov,1);
				if(u.path != null)
				{
					// Drops the point just reached. When the queue empties, the unit stops. If it
					// is selected, a click on its own cell is fed to FindPath.
					u.path.Dequeue();
					if(u.path.Count == 0)
					{
						u.path = null;
						u.moving = false;
						if(SH.SEL_X == dx && SH.SEL_Y == dy)
							FindPath(dx,dy,dx,dy);
					}
				}
			}
		}


		public void MoveUnit(ushort x, ushort y)
		{
			Unit u = this[x,y];
			if(u!=null && u.id_tbl_player == SH.UID)
			{
				if(u.path != null)
				{
					object[] path = u.path.ToArray();
					if(path.Length > 0)
					{
						u.moving=true;
						byte dir = 0;
						Point p = (Point) path[0];
						// Direction codes come from the first path point relative to x,y. They run
						// from 1 for x greater and y smaller through 8 for equal x and y smaller.
						// From (4,4) to (5,4) the code is 2. Only this first step is sent.
						if(p.X>x && p.Y<y) dir=1;
						if(p.X>x && p.Y==y) dir=2;
						if(p.X>x && p.Y>y) dir=3;
						if(p.X==x && p.Y>y) dir=4;
						if(p.X<x && p.Y>y) dir=5;
						if(p.X<x && p.Y==y) dir=6;
						if(p.X<x && p.Y<y) dir=7;
						if(p.X==x && p.Y<y) dir=8;

						CTCPCmd tc = new CTCPCmd(TCP_CMD.CMD_MOVE_UNIT);
						tc.SetP (1, u.id);
						tc.SetPW(2,1, x);
						tc.SetPW(2,2, y);
						tc.SetPB(3,1, dir);
						tc.SetPB(3,2, 1);

						SH.tcp.Send(tc);
					}
				}
			}
		}

		/// <summary>
		/// Skips sorting, so Sort must be called before any lookup, since GetPos needs a sorted
		/// list.
		/// </summary>
		public void AddSimple(Unit u)
		{
			lock(SH.L)
			{
				units[u.x,u.y]=u.id;
				ulist.Add(u);
			}
		}

		public Unit this[ushort x, ushort y]
		{
			get
			{
				lock(SH.L)
				{
					if(units[x,y] != 0)
					{
						int pos = GetPos(units[x,y]);
						if(pos>=0)
						{
							Unit u = (Unit) ulist[pos];
							return u;
						}
					}
					return null;
				}
			}
			set
			{
				lock(SH.L)
				{
					// Removing by id first clears the cell of any earlier placement of the same
					// unit.
					Remove(value);

					units[value.x,value.y] = value.id;
					ulist.Add(value);
					ulist.Sort();
				}
			}
		}

		public void Sort()
		{
			lock(SH.L)
			{
				ulist.Sort();
			}
		}
	}
}
