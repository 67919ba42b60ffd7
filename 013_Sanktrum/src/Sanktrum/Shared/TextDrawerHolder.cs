/*
 * Draws short text messages that fade and rise over the map. TextDrawer holds one message's
 * position, colour and offset. TextDrawerHolder runs a timer every 75 ms that ages every started
 * message and asks for a redraw. Its Draw method paints them and removes those whose count has run
 * out. Messages from AddW wait in a queue while others are showing.
 */
using System.Threading;
using System.Collections;
using System.Drawing;
using Sanktrum.TransmitTypes;
using Sanktrum.TCP;

namespace Sanktrum.Shared
{
	public class TextDrawer
	{
		string text;
		ushort x;
		ushort y;

		Graphics G;

		int ix;
		int iy;

		public Font font;
		public int count;
		public int c;
		public int oo;
		public int oostep;
		public int step;
		public bool clean_coords=false;
		public bool started=false;
		public int instep=0;

		private void Init(string t, ushort sx, ushort sy)
		{
			text=t;
			started=false;
			x=sx;
			y=sy;
			G = ShGui.pDrawFrm.G;
			// With these defaults a message lasts 45 ticks (about 3.4 s at 75 ms). Over that time
			// its grey falls from 255 to 120 and it rises 90 pixels.
			count=45;
			c=0xff;
			oo=0;
			oostep=2;
			instep=0;
			step=3;
			clean_coords=false;
			font = new System.Drawing.Font("Verdana", 7, FontStyle.Bold);
		}

		public TextDrawer(string t, ushort sx, ushort sy)
		{
			Init(t,sx,sy);
		}

		public void Start()
		{
			if(clean_coords)
			{
				ix=0x01;
				iy=0xe1;
			}
			started=true;
		}

		public int Draw()
		{
			int lx, ly;
			if(clean_coords)
			{
				lx = ix;
				ly = iy - oo;
			}
			else
			{
				// Converts map cells to 24-pixel screen positions relative to the view's top left
				// in SH.LT.
				lx = (x - SH.LT.X) * 0x18;
				ly = (y - SH.LT.Y) * 0x18 - oo;
			}

			G.DrawString(text,font,new SolidBrush(Color.FromArgb(c,c,c)),lx,ly);
			
			return count;
		}
	}


	public class TextDrawerHolder
	{
		ArrayList list;
		Queue qe;
		bool CanDraw = false;

		System.Threading.TimerCallback tmc;
		System.Threading.Timer tmr;

		public void Stop()
		{
			lock(SH.L)
			{
				CanDraw = false;
				list.Clear();
			}
		}

		public void TimerCallback(object obj)
		{
			// The count is read before the lock is taken. The updates themselves run under SH.L.
			if(list.Count > 0)
			{
				lock(SH.L)
				{
					foreach(TextDrawer td in list)
					{
						if(td.started)
						if(td.count > 0) 
						{
							td.count --;
							td.c -= td.step;
							td.oo += td.oostep;
							td.instep ++;
						}
					}
				}
				SH.Post(SH.State.Redraw);
			}
		}

		public TextDrawerHolder()
		{
			list = new ArrayList();
			qe = new Queue();
			tmc = new System.Threading.TimerCallback(TimerCallback);
			tmr = new System.Threading.Timer(tmc, this, 0, 75);
		}

		public void Add(string t, int sx, int sy)
		{
			CanDraw = true;
			TextDrawer td = new TextDrawer(t, (ushort)sx, (ushort)sy);

			lock(SH.L)
			{
				td.Start();
				list.Add(td);
			}
		}

		public void AddW(string t)
		{
			CanDraw = true;
			TextDrawer td = new TextDrawer(t,0,0);
			td.step=0;
			// AddW messages do not fade, rise one pixel per tick and last 200 ticks (15 s) at a
			// fixed position.
			td.count=200;
			td.oostep=1;
			td.font = new System.Drawing.Font("Times New Roman", 6, FontStyle.Regular);
			td.clean_coords = true;

			lock(SH.L)
			{
				// Starts at once only when nothing else is showing. Otherwise it waits for Draw to
				// release it.
				if(list.Count > 0)
					qe.Enqueue(td);
				else
				{
					list.Add(td);
					td.Start();
				}
			}
		}

		public void Draw()
		{
			bool redrawed = false;
			if(CanDraw)
			{
				ArrayList removeList = new ArrayList();
				TextDrawer tclast = null;
				lock(SH.L)
				{
					foreach(TextDrawer td in list)
					{
						tclast = td;
						if(td.Draw() <= 0) removeList.Add(td);
					}
				}
				// The next queued message starts once the last entry in the list has aged more
				// than 10 ticks. The finished entries are collected first because the list cannot
				// be changed while it is enumerated.
				if(tclast != null && tclast.instep > 10)
				{
					if(qe.Count > 0)
					{
						TextDrawer tdd = (TextDrawer) qe.Dequeue();
						tdd.Start();
						lock(SH.L)
						{
							list.Add(tdd);
						}
					}
				}
				foreach(TextDrawer td in removeList)
				{
					lock(SH.L)
					{
						list.Remove(td);
					}
					redrawed = true;
				}
				if(redrawed)
					SH.Post(SH.State.Redraw);
			}
		}
	}
}
