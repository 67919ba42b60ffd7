/*
 * A minimap of the whole game world, one pixel per map cell, built off the UI thread and then
 * scrolled and clicked to recenter the main view. Init must run first to size the bitmaps and
 * scroll ranges. StartBuild then runs BuildMiniMap on a worker thread, which paints the terrain,
 * units and castles into offscreen, sets MapReady and posts follow-up states. Draw copies the
 * visible window of offscreen into MapControl's image, and a click, a scroll or the Goto button
 * triggers it.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using System.Threading;
using System.Drawing.Imaging;
using Microsoft.WindowsCE.Forms;
using System.Reflection;
using WinAPI;
using Sanktrum.Shared;
using Sanktrum.TCP;
using Sanktrum.TransmitTypes;

namespace Sanktrum
{
	/// <summary>
	/// Summary description for minimapFrm.
	/// </summary>
	public class minimapFrm : System.Windows.Forms.Form
	{
		/// <summary>
		/// Hides this form and shows the main drawing form; the form stays alive so the built
		/// minimap can be shown again.
		/// </summary>
		private SanktrumControls.BitmapButton closeBtn;
		private System.Windows.Forms.Label label1;
		public MapControl map;
		public System.Windows.Forms.VScrollBar scrV;
		public System.Windows.Forms.HScrollBar scrH;
		private System.Drawing.Bitmap offscreen;
		public bool MapReady = false;
		private System.Windows.Forms.TextBox textX;
		private System.Windows.Forms.TextBox textY;
		private SanktrumControls.BitmapButton btnGoto;
		private System.Windows.Forms.PictureBox pct;

		public minimapFrm()
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			base.Dispose( disposing );
		}

		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(minimapFrm));
			this.pct = new System.Windows.Forms.PictureBox();
			this.closeBtn = new SanktrumControls.BitmapButton();
			this.label1 = new System.Windows.Forms.Label();
			this.textX = new System.Windows.Forms.TextBox();
			this.textY = new System.Windows.Forms.TextBox();
			this.btnGoto = new SanktrumControls.BitmapButton();
			this.map = new MapControl();
			this.scrV = new System.Windows.Forms.VScrollBar();
			this.scrH = new System.Windows.Forms.HScrollBar();
			// 
			// pct
			// 
			this.pct.Image = ((System.Drawing.Image)(resources.GetObject("pct.Image")));
			this.pct.Size = new System.Drawing.Size(240, 320);
			// 
			// closeBtn
			// 
			this.closeBtn.Down = false;
			this.closeBtn.Image = ((System.Drawing.Image)(resources.GetObject("closeBtn.Image")));
			this.closeBtn.Location = new System.Drawing.Point(220, 4);
			this.closeBtn.Size = new System.Drawing.Size(16, 16);
			this.closeBtn.Text = "bitmapButton1";
			this.closeBtn.Click += new System.EventHandler(this.closeBtn_Click);
			// 
			// label1
			// 
			this.label1.Font = new System.Drawing.Font("Verdana", 8F, System.Drawing.FontStyle.Bold);
			this.label1.Location = new System.Drawing.Point(64, 6);
			this.label1.Size = new System.Drawing.Size(112, 14);
			this.label1.Text = "Mini Map";
			this.label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
			// 
			// textX
			// 
			this.textX.Location = new System.Drawing.Point(8, 30);
			this.textX.Size = new System.Drawing.Size(56, 20);
			this.textX.Text = "0";
			this.textX.LostFocus += new System.EventHandler(this.textX_LostFocus);
			this.textX.GotFocus += new System.EventHandler(this.textY_GotFocus);
			// 
			// textY
			// 
			this.textY.Location = new System.Drawing.Point(68, 30);
			this.textY.Size = new System.Drawing.Size(56, 20);
			this.textY.Text = "0";
			this.textY.LostFocus += new System.EventHandler(this.textX_LostFocus);
			this.textY.GotFocus += new System.EventHandler(this.textY_GotFocus);
			// 
			// btnGoto
			// 
			this.btnGoto.Down = false;
			this.btnGoto.Image = ((System.Drawing.Image)(resources.GetObject("btnGoto.Image")));
			this.btnGoto.Location = new System.Drawing.Point(128, 32);
			this.btnGoto.Size = new System.Drawing.Size(104, 17);
			this.btnGoto.Text = "bitmapButton1";
			this.btnGoto.Click += new System.EventHandler(this.btnGoto_Click);
			// 
			// map
			// 
			this.map.Location = new System.Drawing.Point(8, 54);
			this.map.Size = new System.Drawing.Size(214, 246);
			this.map.MouseDown += new System.Windows.Forms.MouseEventHandler(this.map_MouseDown);
			// 
			// scrV
			// 
			this.scrV.Location = new System.Drawing.Point(224, 52);
			this.scrV.Maximum = 91;
			this.scrV.Size = new System.Drawing.Size(12, 248);
			this.scrV.SmallChange = 3;
			this.scrV.ValueChanged += new System.EventHandler(this.scrV_ValueChanged);
			// 
			// scrH
			// 
			this.scrH.Location = new System.Drawing.Point(6, 302);
			this.scrH.Maximum = 91;
			this.scrH.Size = new System.Drawing.Size(230, 12);
			this.scrH.SmallChange = 3;
			this.scrH.ValueChanged += new System.EventHandler(this.scrV_ValueChanged);
			// 
			// minimapFrm
			// 
			this.Text = "Sanktrum.NET";
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None;
			this.ClientSize = new System.Drawing.Size(240, 320);
			this.Controls.Add(this.scrH);
			this.Controls.Add(this.scrV);
			this.Controls.Add(this.map);
			this.Controls.Add(this.btnGoto);
			this.Controls.Add(this.textY);
			this.Controls.Add(this.textX);
			this.Controls.Add(this.label1);
			this.Controls.Add(this.closeBtn);
			this.Controls.Add(this.pct);
			this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
			this.Load += new System.EventHandler(this.minimapFrm_Load);

		}
		#endregion

		private void closeBtn_Click(object sender, System.EventArgs e)
		{
			ShGui.pDrawFrm.Show();
			this.Hide();
		}

		/// <summary>
		/// Runs BuildMiniMap on a new thread; the caller learns it has finished through MapReady
		/// and the posted MinimapEnd state.
		/// </summary>
		public void StartBuild()
		{
			Thread th = new Thread( new ThreadStart(BuildMiniMap));
			th.Priority = ThreadPriority.Normal;
			th.Start();
		}

		/// <summary>
		/// Resets the bitmaps for the current world size. The scroll maximum equals the world size,
		/// so scrolling past the edge exposes the black fill that Draw paints.
		/// </summary>
		public void Init()
		{
			map.Image = new Bitmap(map.Width, map.Height);
			offscreen = new Bitmap(SH.Party.size_x, SH.Party.size_y);
			// b is the back buffer that Draw composes into before copying it to map.Image.
			b = new Bitmap(map.Width, map.Height);
			
			scrV.Maximum = SH.Party.size_y;
			scrV.Value = 0;
			scrH.Maximum = SH.Party.size_x;
			scrH.Value = 0;
			MapReady = false;
		}

		private Bitmap b;

		/// <summary>
		/// The minimap is one pixel per cell, so the clicked cell is the scroll offset plus the
		/// click point. For example, scrH 40 plus click X 12 gives cell 52.
		/// </summary>
		public void map_MouseDown(object obj, MouseEventArgs e)
		{
			SH.CenterTo((ushort)(scrH.Value+e.X), (ushort)(scrV.Value+e.Y));
			this.Draw();
		}

		/// <summary>
		/// Terrain and unit pixels go straight into offscreen. Castle circles go onto terbmp, whose
		/// gray background is made transparent by the colour key, so the circles overlay offscreen
		/// in a single composite.
		/// </summary>
		public void BuildMiniMap()
		{
			Bitmap terbmp = new Bitmap(SH.Party.size_x, SH.Party.size_y);
			ImageAttributes attrib = new ImageAttributes();
			// Draw stuff on built-in map....
			Graphics gr = Graphics.FromImage(offscreen);
			Graphics map = Graphics.FromImage(terbmp);
			gr.FillRectangle(new SolidBrush(Color.Gray), new Rectangle(0, 0, SH.Party.size_x, SH.Party.size_y));
			map.FillRectangle(new SolidBrush(Color.Gray), new Rectangle(0, 0, SH.Party.size_x, SH.Party.size_y));
			// Pixel (0,0) has just been filled gray, so gray becomes the transparent key when
			// terbmp is drawn onto offscreen.
			attrib.SetColorKey(offscreen.GetPixel(0,0), offscreen.GetPixel(0,0));
			for (ushort x = 0; x < SH.Party.size_x; x++)
			{
				for (ushort y = 0; y < SH.Party.size_y; y++)
				{
					Unit unit = null;
					if (SH.Units.UnitExists(x, y))
					{
						unit = SH.Units[x,y];
					}
					Castle cstl = SH.Castles[x, y];
					// Cells with a Map value of 0 keep the gray fill; for the others, a Fog value
					// above 0 picks the lighter shade of each terrain colour.
					if (SH.Map[x,y] > 0)
					{
						Terrain ter = SH.GetTerrain(x,y);
						switch (ter)
						{
							case Terrain.Water:
								if (SH.Fog[x,y] > 0)
									offscreen.SetPixel(x,y,Color.FromArgb(56,202,209));
								else
									offscreen.SetPixel(x,y,Color.FromArgb(31,184,204));
								break;
							case Terrain.Mountains:
							case Terrain.Hills:
								if (SH.Fog[x,y] > 0)
									offscreen.SetPixel(x,y,Color.FromArgb(158,153,0));
								else
									offscreen.SetPixel(x,y,Color.FromArgb(121,128,0));
								break;
							case Terrain.Rough:
								if (SH.Fog[x,y] > 0)
									offscreen.SetPixel(x,y,Color.FromArgb(60,153,0));
								else
									offscreen.SetPixel(x,y,Color.FromArgb(0,110,0));
								break;
							case Terrain.Plains:
							case Terrain.Forest:
								if (SH.Fog[x,y] > 0)
									offscreen.SetPixel(x,y,Color.FromArgb(70,163,0));
								else
									offscreen.SetPixel(x,y,Color.FromArgb(0,120,0));
								break;
						}

					}
					// A unit pixel overwrites the terrain pixel. Checks run in order: own units,
					// enemy == 0, owner 0, then the relation. A unit matching none of them leaves
					// the terrain colour.
					if (unit != null)
					{
						if (unit.id_tbl_player == SH.UID)
							offscreen.SetPixel(x,y,Color.FromArgb(0,255,0));
						else if (unit.enemy == 0)
							offscreen.SetPixel(x,y,System.Drawing.Color.White);
						else if (unit.id_tbl_player == 0)
							offscreen.SetPixel(x,y,System.Drawing.Color.Red);
						else if (unit.relation == Relation.War)
							offscreen.SetPixel(x,y,System.Drawing.Color.Black);
						else if (unit.relation == Relation.None)
							offscreen.SetPixel(x,y,System.Drawing.Color.BlueViolet);
						else if (unit.relation == Relation.Neutral)
							offscreen.SetPixel(x,y,System.Drawing.Color.Yellow);

					}
					if (cstl != null)
					{
						// Only castle types 5 and 10 are drawn. The colour defaults to black and
						// comes from the owner's relation stored in reserved[0]; an unknown owner
						// is drawn red.
						if (cstl.type == 5 || cstl.type == 10)
						{
							System.Drawing.Color color = System.Drawing.Color.Black;
							if (cstl.id_tbl_players == SH.UID) color = System.Drawing.Color.FromArgb(0,255,0);
							else if (cstl.id_tbl_players == 0) color = System.Drawing.Color.Red;
							else
							{
								PlayerInfo inf = SH.Players.CheckPlayerInfo(cstl.id_tbl_players, 0);
								if (inf != null)
								{
									switch ((Relation)inf.reserved[0])
									{
										case Relation.Ally: color = System.Drawing.Color.White;
											break;
										case Relation.None: color = System.Drawing.Color.BlueViolet;
											break;
										case Relation.Neutral: color = System.Drawing.Color.Yellow;
											break;
										case Relation.War: color = System.Drawing.Color.Black;
											break;
									}
								}
								else
									color = System.Drawing.Color.Red;
							}
							// Type 5 gets a 7x7 circle and type 10 a 4x4 circle, both centred on
							// the cell and outlined in black.
							if (cstl.type == 5)
							{
								map.FillEllipse(new SolidBrush(color), new Rectangle(x-3,y-3,7,7));
								map.DrawEllipse(new Pen(System.Drawing.Color.Black), new Rectangle(x-3,y-3,7,7));
							}
							if (cstl.type == 10)
							{
								map.FillEllipse(new SolidBrush(color), new Rectangle(x-2,y-2,4,4));
								map.DrawEllipse(new Pen(System.Drawing.Color.Black), new Rectangle(x-2,y-2,4,4));
							}
						}
					}
				}
			}
			// Merges the castle layer onto offscreen, skipping the gray key pixels.
			gr.DrawImage(terbmp, new Rectangle(0,0, SH.Party.size_x, SH.Party.size_y), 
				0,0,SH.Party.size_x,SH.Party.size_y, GraphicsUnit.Pixel, attrib);
			MapReady = true;
			SH.Post(SH.State.CenterMapTo, "", (ushort)SH.LT.X, (ushort)SH.LT.Y);
			SH.Post(SH.State.MinimapEnd);
		}

		/// <summary>
		/// Both coordinate boxes share these handlers: gaining focus shows the soft input panel and
		/// losing focus hides it.
		/// </summary>
		private void textY_GotFocus(object sender, System.EventArgs e)
		{
			API.SipShowIM(API.SIPF_FLAG.SIPF_ON);
		}

		private void textX_LostFocus(object sender, System.EventArgs e)
		{
			API.SipShowIM(API.SIPF_FLAG.SIPF_OFF);
		}

		/// <summary>
		/// Fills b black, copies the map.Width × map.Height area of offscreen starting at the
		/// scroll offsets, and outlines a 10x10 box at SH.LT relative to the scroll position. The
		/// result is copied into map.Image and repainted.
		/// </summary>
		public void Draw()
		{
			Graphics gfx = Graphics.FromImage(this.b);
			Graphics gr = Graphics.FromImage(this.map.Image);

			gfx.FillRectangle(new SolidBrush(System.Drawing.Color.Black), 
				new Rectangle(0, 0, map.Width, map.Height));
			gfx.DrawImage(this.offscreen, new Rectangle(0, 0, map.Width, map.Height),
				new Rectangle(scrH.Value, scrV.Value, map.Width, map.Height), GraphicsUnit.Pixel);

			gfx.DrawRectangle(new Pen(System.Drawing.Color.White), 
				new Rectangle(SH.LT.X-scrH.Value, SH.LT.Y-scrV.Value, 10, 10));

			gr.DrawImage(this.b, 0, 0);
			this.map.Invalidate();
		}

		private void btnGoto_Click(object sender, System.EventArgs e)
		{
			try
			{
				// Convert.ToUInt16 throws on text that is not a number or is outside 0–65535; the
				// catch then drops the request without recentering.
				ushort px = Convert.ToUInt16(this.textX.Text);
				ushort py = Convert.ToUInt16(this.textY.Text);
				SH.CenterTo(px, py);
				API.SipShowIM(API.SIPF_FLAG.SIPF_OFF);
				Draw();
			}
			catch
			{
				return;
			}
		}

		private void minimapFrm_Load(object sender, System.EventArgs e)
		{
			this.WindowState = FormWindowState.Maximized;
			pct.Image = new Bitmap(this.GetType().Module.Assembly.GetManifestResourceStream("SanktrumNET.pics.mainback.gif"));
		}

		/// <summary>
		/// Handles both scroll bars; skips redrawing while the form is hidden.
		/// </summary>
		private void scrV_ValueChanged(object sender, System.EventArgs e)
		{
			if (this.Visible) Draw();
		}
	}

	/// <summary>
	/// A control that only paints its Image bitmap at 0,0.
	/// </summary>
	public class MapControl : System.Windows.Forms.Control
	{
		Bitmap _Image;

		public Bitmap Image
		{
			get { return _Image; }
			set
			{
				if (value != _Image)
				{
					_Image = value;
					this.Invalidate();
				}
			}
		}
		/// <summary>
		/// Replaces the image with a blank bitmap of the new size, so any contents are lost on
		/// resize.
		/// </summary>
		protected override void OnResize(EventArgs e)
		{
			base.OnResize(e);
			Image = new Bitmap(this.Size.Width, this.Size.Height);
		}

		/// <summary>
		/// Left empty so the background is not erased before OnPaint draws the bitmap over it.
		/// </summary>
		protected override void OnPaintBackground(PaintEventArgs e)
		{

		}
		protected override void OnPaint(PaintEventArgs e)
		{
			Graphics gr = this.CreateGraphics();
			gr.DrawImage(this._Image, 0,0);
		}
	}
}
