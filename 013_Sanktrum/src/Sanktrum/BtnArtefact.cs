/*
 * BtnArtefact shows one artefact on a bitmap button: it looks up the artefact's info record in
 * Shared.SH.Artefacts and paints the icon, its counters and a coloured marker in the shared
 * picture box. ArtsHolder keeps static state: one array of the unit's own artefacts followed by
 * those lying on its map cell, a scroll position Index and a SelectedIndex. Collect builds the
 * array, SetButtons shows a two-slot window of it in barts and enables the action buttons, and
 * ClickButton changes the selection and then calls SetButtons again. Drop, burn and use build a
 * TCP command from SEL_X/SEL_Y and the selected artefact, clear the selection, send it and post a
 * redraw.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using SanktrumControls;
using Microsoft.WindowsCE.Forms;

namespace Sanktrum
{
	public class BtnArtefact : BitmapButton
	{
		Sanktrum.TransmitTypes.Artefact		_Artefact;
		Sanktrum.TransmitTypes.ArtefactInfo	_ArtefactInfo;
		public  Sanktrum.TransmitTypes.ArtefactInfo ArtefactInfo
		{
			get{ return _ArtefactInfo; }
		}

		public Sanktrum.TransmitTypes.Artefact Artefact
		{
			get{ return _Artefact; }
			// Runs only when a different reference is assigned. The key's id is taken from mdft,
			// and the whole list is binary-searched with a null comparer, so Artefacts must be
			// sorted by that id under the default comparison and the value must not be null. If
			// nothing is found, the info stays null and OnPaint treats the slot as empty.
			set{
				if (_Artefact != value) {
					_Artefact = value;			
					Sanktrum.TransmitTypes.ArtefactInfo key = new Sanktrum.TransmitTypes.ArtefactInfo();
					key.id = _Artefact.mdft;
					int found = Shared.SH.Artefacts.BinarySearch(0, Shared.SH.Artefacts.Count, key, null);
					if (found >= 0) _ArtefactInfo = (Sanktrum.TransmitTypes.ArtefactInfo)(Shared.SH.Artefacts[found]);
					else		_ArtefactInfo = null;
					this.Invalidate();
				}
			}
		}

		System.Drawing.Font _font;

		/// <summary>
		/// Clears both fields directly rather than through the Artefact setter, which reads mdft
		/// from the value it is given.
		/// </summary>
		public void SetNull()
		{
			if (_Artefact != null || _ArtefactInfo != null) {
				_Artefact = null;
				_ArtefactInfo = null;
				this.Invalidate();
			}
		}

		/// <summary>
		/// Area of the picture box image that OnPaint fills as this slot's marker.
		/// </summary>
		Rectangle rect;
		public BtnArtefact(Rectangle r)
		{
			this.Image = new Bitmap(this.GetType().Module.Assembly.GetManifestResourceStream("SanktrumNET.pics.btn_artefact.gif"));
			_font = new Font("Verdana", 6.75F, FontStyle.Bold);
			_Artefact = null;
			this.FixedClick = true;
			rect = r;
		}

		protected override void OnPaint(PaintEventArgs e)
		{
			base.OnPaint (e);
			// Draws the 32x32 icon at (1,1), then t_count in red at the top and c_count in lime at
			// the bottom. For example, text 10 pixels high gets a black box from y=21 to y=31.
			if (Artefact != null && _ArtefactInfo != null) {
				Graphics g = this.CreateGraphics();
				g.DrawImage(_ArtefactInfo.bitmap, new Rectangle(1, 1, 32, 32), new Rectangle(0, 0, 32, 32), GraphicsUnit.Pixel);
				if (Artefact.t_count > 0) {
					string s = Artefact.t_count.ToString();
					SizeF size = g.MeasureString(s, _font);
					g.FillRectangle(new SolidBrush(Color.Black), new Rectangle(3, 3, (int)size.Width, (int)size.Height));
					g.DrawString(s, _font, new SolidBrush(Color.Red), 3, 3);
				}
				if (Artefact.c_count > 0) {
					string s = Artefact.c_count.ToString();
					SizeF size = g.MeasureString(s, _font);
					g.FillRectangle(new SolidBrush(Color.Black), new Rectangle(3, 31 - (int)size.Height, (int)size.Width, (int)size.Height));
					g.DrawString(s, _font, new SolidBrush(Color.Lime), 3, 31f-size.Height);
				}
				// The marker is yellow when mdfl is 1 and lime otherwise. The early return stops
				// the black fill below, which marks an empty slot.
				g = Graphics.FromImage(Shared.ShGui.pDrawFrm.pictureBox1.Image);
				if (Artefact.mdfl == 1) g.FillRectangle(new SolidBrush(Color.Yellow), rect);
				else					g.FillRectangle(new SolidBrush(Color.Lime), rect);
				Shared.ShGui.pDrawFrm.pictureBox1.Invalidate();
				return;
			}
			Graphics gg = Graphics.FromImage(Shared.ShGui.pDrawFrm.pictureBox1.Image);
			gg.FillRectangle(new SolidBrush(Color.Black), rect);
			Shared.ShGui.pDrawFrm.pictureBox1.Invalidate();
		}
	}

	public class ArtsHolder
	{
		private static Sanktrum.TransmitTypes.Artefact[]		arts;
		private static BtnArtefact								bart;
		private static Sanktrum.TransmitTypes.Unit				unit;
		/// <summary>
		/// Index is the array position shown in the first slot, and SelectedIndex is an absolute
		/// array position, where -1 means nothing is selected.
		/// </summary>
		private static int										Index = 0;
		private static int										SelectedIndex = -1;

		/// <summary>
		/// Counts only the unit's own entries whose is_artefact flag is set. Ground items are not
		/// counted.
		/// </summary>
		private static int ArtCount;
		/// <summary>
		/// Index is not bounds-checked here. SetButtons enables left only when Index &gt; 0, and
		/// right only when Index + 2 is less than the array length.
		/// </summary>
		public static void Scroll(int d)
		{
			if (d>0)	Index++;
			else		Index--;
		}

		public static void Reset()
		{
			Index = 0;
			SelectedIndex = -1;
		}

		public static void DropDownArtefact()
		{
			if (SelectedIndex >= 0) {
				// Picking up is refused when mdfl is 1 and four counted artefacts are already
				// carried.
				if (arts[SelectedIndex].mdfl == 1 && ArtCount >=4) {
					Shared.SH.Output(Shared.MessageType.MSG_NOTICE, "Your unit has maximum artefacts weared already!", DateTime.Now, 0, 0, 0, true, false);
					return;
				}

				// One command covers both pickup and drop: words 1 and 2 of parameter 1 carry the
				// selected cell, and parameter 2 carries the artefact id. Reset runs before
				// sending, so the scroll position also returns to 0.
				Sanktrum.TCP.CTCPCmd cmd = new Sanktrum.TCP.CTCPCmd(Sanktrum.TCP.TCP_CMD.CMD_ART_PICKUP_DROP);
				cmd.SetPW(1, 1, Shared.SH.SEL_X);
				cmd.SetPW(1, 2, Shared.SH.SEL_Y);
				cmd.SetP(2, arts[SelectedIndex].id);
				Reset();
				Shared.SH.tcp.Send(cmd);
				Shared.SH.Post(Shared.SH.State.Redraw);
			}
		}

		public static void GetArtefactInfo()
		{
			if (bart != null && bart.Down && bart.ArtefactInfo != null) {
				string s = bart.ArtefactInfo.sz_desc;
				// Only the <b>, </b> and <br> tags are removed, and any other markup stays in the
				// text.
				s = s.Replace("<b>", "");
				s = s.Replace("<br>", "");
				s = s.Replace("</b>", "");
				Shared.SH.Output(Shared.MessageType.MSG_NOTICE, s, DateTime.Now, 0, 0, 0, true, false);
			}
		}

		
		public static void BurnArtefact()
		{
			Sanktrum.TCP.CTCPCmd cmd = new Sanktrum.TCP.CTCPCmd(Sanktrum.TCP.TCP_CMD.CMD_ART_BURN);
			cmd.SetPW(1, 1, Shared.SH.SEL_X);
			cmd.SetPW(1, 2, Shared.SH.SEL_Y);
			// Burn sends both mdft and id, and unlike drop it posts the redraw before sending.
			cmd.SetP(2, arts[SelectedIndex].mdft);
			cmd.SetP(3, arts[SelectedIndex].id);
			Reset();
			Shared.SH.Post(Shared.SH.State.Redraw);
			Shared.SH.tcp.Send(cmd);
		}

		public static void UseArtefact()
		{
			// Usable value 1 acts at once. For any other value, a hint to pick a target is shown
			// if the toggle-style use button is held down.
			if (bart.ArtefactInfo.usable == 1) {
				Sanktrum.TCP.CTCPCmd cmd = new Sanktrum.TCP.CTCPCmd(Sanktrum.TCP.TCP_CMD.CMD_ART_USE);
				cmd.SetPW(1, 1, Shared.SH.SEL_X);
				cmd.SetPW(1, 2, Shared.SH.SEL_Y);
				cmd.SetP(2, arts[SelectedIndex].mdft);
				cmd.SetP(3, arts[SelectedIndex].id);
				Reset();
				Shared.SH.tcp.Send(cmd);
				Shared.SH.Post(Shared.SH.State.Redraw);
			} else {
				if (Shared.ShGui.pDrawFrm.btnArtUse.Down)
					Shared.SH.Output(Shared.MessageType.MSG_NOTICE, "Now tap on target unit to activate artefact!", DateTime.Now, 0, 0, 0, true, false);
			}
		}

		public static void UseArtefactOnTarget(ushort x, ushort y)
		{
			// Only usable value 2 is sent here, with the target cell as parameter 4. Only
			// SelectedIndex is cleared, so the scroll position is kept.
			if (bart.ArtefactInfo.usable == 2) {
				Sanktrum.TCP.CTCPCmd cmd = new Sanktrum.TCP.CTCPCmd(Sanktrum.TCP.TCP_CMD.CMD_ART_USE);
				cmd.SetPW(1, 1, Shared.SH.SEL_X);
				cmd.SetPW(1, 2, Shared.SH.SEL_Y);
				cmd.SetP(2, arts[SelectedIndex].mdft);
				cmd.SetP(3, arts[SelectedIndex].id);
				cmd.SetPW(4, 1, x);
				cmd.SetPW(4, 2, y);
				SelectedIndex = -1;
				Shared.SH.tcp.Send(cmd);
				Shared.SH.PlaySound("select.wav");
			}
		}

		public static void Collect(Sanktrum.TransmitTypes.Unit u)
		{
			unit = u;
			Sanktrum.Shared.ArtefactHolder h = Sanktrum.Shared.SH.GA.Get(u.x, u.y);
			ArtCount = 0;

			// The unit's artefacts come first and the ground items at the same cell follow them.
			// For example, 3 carried and 2 on the ground give c=5, with ground items at positions
			// 3 and 4.
			int c = (u.Artefacts!=null?u.Artefacts.Count:0) + (h!=null?h.Count:0);
			if (c > 0) {
				arts = new Sanktrum.TransmitTypes.Artefact[c];
				int n = 0;
				if (u.Artefacts != null) {
					for (int i=0; i<u.Artefacts.Count; i++) {
						arts[n] = (Sanktrum.TransmitTypes.Artefact)u.Artefacts[i];
						if (arts[n].is_artefact) ArtCount++;
						n++;
					}
				}
				if (h != null) {
					object[] o = h.GetObjects();
					for (int i=0; i<h.Count; i++) {
						arts[n] = (Sanktrum.TransmitTypes.Artefact)o[i];
						n++;
					}
				}
				// If the old selection or scroll position is outside the new array, both are
				// reset. When c is 0, the array becomes null but the indexes are left unchanged.
				if (SelectedIndex >= c || Index >= c) {
					SelectedIndex = -1;
					Index = 0;
				}
			} else {
				arts = null;
				return;
			}
		}

		public static void DisableButtons()
		{
			for (int i=0; i<2; i++) {
				Shared.ShGui.pDrawFrm.barts[i].Enabled = false;
				Shared.ShGui.pDrawFrm.barts[i].SetNull();
			}
			Shared.ShGui.pDrawFrm.btnARight.Enabled = false;
			Shared.ShGui.pDrawFrm.btnALeft.Enabled = false;
			Shared.ShGui.pDrawFrm.btnArtBurn.Enabled = false;
			Shared.ShGui.pDrawFrm.btnArtDrop.Enabled = false;
			Shared.ShGui.pDrawFrm.btnArtUse.Enabled = false;
		}

		public static void SetButtons()
		{
			Shared.ShGui.pDrawFrm.mu_ai.Enabled = false;
			BtnArtefact _bart = null;
			if (arts != null) {
				int i = Index;
				// Slot n shows arts[Index+n]. For example, with Index 1 and four entries, the
				// slots show 1 and 2, both arrows are enabled, and any selection outside those
				// slots leaves both buttons up.
				for (int n=0; n<2; n++, i++) {
					if (i < arts.Length) {
						Shared.ShGui.pDrawFrm.barts[n].Enabled = true;
						Shared.ShGui.pDrawFrm.barts[n].Artefact = arts[i];
						if (i == SelectedIndex) {
							Shared.ShGui.pDrawFrm.barts[n].Down = true;
							_bart = Shared.ShGui.pDrawFrm.barts[n];
							Shared.ShGui.pDrawFrm.mu_ai.Enabled = true;
						} else {
							Shared.ShGui.pDrawFrm.barts[n].Down = false;
						}
					} else {
						Shared.ShGui.pDrawFrm.barts[n].Enabled = false;
						Shared.ShGui.pDrawFrm.barts[n].SetNull();
					}
				}
				if (Index > 0)	Shared.ShGui.pDrawFrm.btnALeft.Enabled = true;
				else			Shared.ShGui.pDrawFrm.btnALeft.Enabled = false;
				if (Index + 2 < arts.Length)	Shared.ShGui.pDrawFrm.btnARight.Enabled = true;
				else							Shared.ShGui.pDrawFrm.btnARight.Enabled = false;
			} else {
				DisableButtons();
			}

			// The use toggle is released whenever the selected button changes, so a pending target
			// choice does not carry over to another artefact.
			if (bart != _bart)
				Shared.ShGui.pDrawFrm.btnArtUse.Down = false;

			bart = _bart;
			// Actions are offered only for the player's own unit with turns_real above 0, and only
			// when a real artefact is pressed down.
			if (unit != null && unit.id_tbl_player == Shared.SH.UID && unit.turns_real > 0 && bart != null && bart.Artefact.is_artefact && bart.Down) {
				if (bart.Artefact.mdfl == 2) {
					Shared.ShGui.pDrawFrm.btnArtBurn.Enabled = true;

					if (bart.ArtefactInfo != null && bart.ArtefactInfo.usable == 1 && bart.Artefact.c_count == 0 && bart.Artefact.t_count == 0) {
						// Usable value 1 makes use a plain push button and also allows drop. The
						// return skips the drop rule below.
						Shared.ShGui.pDrawFrm.btnArtUse.FixedClick = false;
						Shared.ShGui.pDrawFrm.btnArtUse.Down = false;
						Shared.ShGui.pDrawFrm.btnArtUse.Enabled = true;
						Shared.ShGui.pDrawFrm.btnArtDrop.Enabled = true;
						return;
					} else if (bart.ArtefactInfo != null && bart.ArtefactInfo.usable == 2 && bart.Artefact.c_count == 0 && bart.Artefact.t_count == 0) {
						// Usable value 2 makes use a toggle that stays down while waiting for the
						// target tap.
						Shared.ShGui.pDrawFrm.btnArtUse.FixedClick = true;
						Shared.ShGui.pDrawFrm.btnArtUse.Enabled = true;
					} else {
						Shared.ShGui.pDrawFrm.btnArtUse.Enabled = false;
					}

					if (bart.Artefact.t_count != 0)	Shared.ShGui.pDrawFrm.btnArtDrop.Enabled = false;
					else							Shared.ShGui.pDrawFrm.btnArtDrop.Enabled = true;
				} else {
					Shared.ShGui.pDrawFrm.btnArtBurn.Enabled = false;
					Shared.ShGui.pDrawFrm.btnArtUse.Enabled = false;
					Shared.ShGui.pDrawFrm.btnArtDrop.Enabled = true;
				}
			} else {
				Shared.ShGui.pDrawFrm.btnArtBurn.Enabled = false;
				Shared.ShGui.pDrawFrm.btnArtDrop.Enabled = false;
				Shared.ShGui.pDrawFrm.btnArtUse.Enabled = false;
			}
		}

		public static void ClickButton(object sender)
		{
			BtnArtefact _bart = (BtnArtefact)sender;
			if (_bart.Down) {
				// Turns the pressed slot into an absolute array position (Index + n) and releases
				// the other slot.
				int i = Index;
				for (int n=0; n<2; n++, i++) {
					if (Shared.ShGui.pDrawFrm.barts[n] == _bart)	SelectedIndex = i;
					else											Shared.ShGui.pDrawFrm.barts[n].Down = false;
				}
			} else {
				SelectedIndex = -1;
			}
			SetButtons();
		}
	}
}
