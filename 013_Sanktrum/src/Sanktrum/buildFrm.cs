/*
 * Shows a full-screen build menu for one structure: a 4x4 grid of unit-type buttons held in the
 * shared ShGui.BuildInfo array, nine castle slot buttons, a gold label and a description box.
 * Pressing a unit button records the chosen unit index and type on the form. Pressing a slot then
 * charges that unit's cost from Gold and stamps the unit onto the slot, and releasing the slot
 * refunds it. The Build, Upgrade and Rename buttons each send a command packet over SH.tcp; Build
 * and Upgrade then hide this form and show ShGui.pDrawFrm. X, Y and Type must be set by the caller
 * before those buttons are used.
 */
using System;
using System.Xml.Serialization;
using System.Windows.Forms;
using System.Drawing;
using Microsoft.WindowsCE.Forms;
using System.Reflection;
using System.Text;

using Sanktrum.Shared;
using Sanktrum.TransmitTypes;
using Sanktrum.TCP;
using SanktrumControls;

namespace Sanktrum
{
	public class buildFrm : System.Windows.Forms.Form
	{
		private System.Windows.Forms.Label label1;
		private System.Windows.Forms.PictureBox pct;
		private SanktrumControls.BitmapButton closeBtn;
		private SanktrumControls.BitmapButton btnRename;
		public System.Windows.Forms.TextBox textCastleName;
		public SanktrumControls.BitmapButton btnUpgrade;
		private SanktrumControls.BitmapButton btnBuild;
		/// <summary>
		/// Slot buttons b0..b8 in the same order, so Buttons[i] is bi; the Build handler walks all
		/// nine.
		/// </summary>
		public BtnCastleBuild[] Buttons;
        /// <summary>
        /// Unit chosen in the grid, or -1 for none; set only by the grid button handler.
        /// </summary>
        public int UnitIndex;
        public int UnitType;
		double _Gold;

		public ushort X;
		public ushort Y;
		public byte Type;

		BtnCastleBuild b0;
		BtnCastleBuild b1;
		BtnCastleBuild b2;
		BtnCastleBuild b3;
		BtnCastleBuild b4;
		BtnCastleBuild b5;
		BtnCastleBuild b6;
		BtnCastleBuild b7;

		/// <summary>
		/// Setting Gold also refreshes the label, so Gold = 100 shows "Your gold: 100$"; charges
		/// and refunds go through this setter.
		/// </summary>
		public double Gold
		{
			get { return _Gold; }
			set
			{
				_Gold = value; 
				this.lblGold.Text = "Your gold: "+_Gold.ToString()+"$";
			}
		}

		public System.Windows.Forms.TextBox descUnit;
		private System.Windows.Forms.Label lblGold;
		BtnCastleBuild b8;
		public buildFrm()
		{
            UnitIndex = -1;
            UnitType = -1;
            // Rows are laid out upward: row 0 sits at y=160 and each later row is 31 pixels
            // higher. For example, i=5 gives cy=1, cx=1, so x=7+57=64 and y=129. Tag holds the
            // grid index 0..15.
            int x=7,y=160,i=0;
			for(int cy=0;cy<4;cy++)
			{
				for(int cx=0;cx<4;cx++)
				{
					ShGui.BuildInfo[i] = new BtnUnitBuild();
					ShGui.BuildInfo[i].Location = new System.Drawing.Point(x,y);
					ShGui.BuildInfo[i].FixedClick = true;
					ShGui.BuildInfo[i].Size = new System.Drawing.Size(55,30);
					ShGui.BuildInfo[i].Tag = i; 
					ShGui.BuildInfo[i].MouseUp += new MouseEventHandler(this.BtnKeyUp);
					Controls.Add(ShGui.BuildInfo[i]);
					x+=57;
					i++;
				}
				y-=31;
				x=7;
			}
			b0 = new BtnCastleBuild();
			b1 = new BtnCastleBuild();
			b2 = new BtnCastleBuild();
			b3 = new BtnCastleBuild();
			b4 = new BtnCastleBuild();
			b5 = new BtnCastleBuild();
			b6 = new BtnCastleBuild();
			b7 = new BtnCastleBuild();
			b8 = new BtnCastleBuild();

			// Slots are 26x26 on a 27-pixel pitch, forming a 3x3 grid from (18,197) to (98,277).
			b0.Down=false;
			b0.Location = new System.Drawing.Point(18, 197);
			b0.Size = new System.Drawing.Size(26, 26);
			b0.Text = "bitmapButton1";
			b0.MouseUp += new System.Windows.Forms.MouseEventHandler(this.on_unit_up);

			
			b1.Down=false;
			b1.Location = new System.Drawing.Point(45, 197);
			b1.Size = new System.Drawing.Size(26, 26);
			b1.Text = "bitmapButton1";
			b1.MouseUp += new System.Windows.Forms.MouseEventHandler(this.on_unit_up);

			
			b2.Down=false;
			b2.Location = new System.Drawing.Point(72, 197);
			b2.Size = new System.Drawing.Size(26, 26);
			b2.Text = "bitmapButton1";
			b2.MouseUp += new System.Windows.Forms.MouseEventHandler(this.on_unit_up);

			
			b3.Down=false;
			b3.Location = new System.Drawing.Point(18, 224);
			b3.Size = new System.Drawing.Size(26, 26);
			b3.Text = "bitmapButton1";
			b3.MouseUp += new System.Windows.Forms.MouseEventHandler(this.on_unit_up);

			
			b4.Down=false;
			b4.Location = new System.Drawing.Point(45, 224);
			b4.Size = new System.Drawing.Size(26, 26);
			b4.Text = "bitmapButton2";
			// This slot is hidden and disabled, so the Build handler's Enabled check always skips
			// it.
			b4.Visible = false;
			b4.Enabled = false;
			b4.MouseUp += new System.Windows.Forms.MouseEventHandler(this.on_unit_up);

			
			b5.Down=false;
			b5.Location = new System.Drawing.Point(72, 224);
			b5.Size = new System.Drawing.Size(26, 26);
			b5.Text = "bitmapButton1";
			b5.MouseUp += new System.Windows.Forms.MouseEventHandler(this.on_unit_up);

			
			b6.Down=false;
			b6.Location = new System.Drawing.Point(18, 251);
			b6.Size = new System.Drawing.Size(26, 26);
			b6.Text = "bitmapButton1";
			b6.MouseUp += new System.Windows.Forms.MouseEventHandler(this.on_unit_up);

			
			b7.Down=false;
			b7.Location = new System.Drawing.Point(45, 251);
			b7.Size = new System.Drawing.Size(26, 26);
			b7.Text = "bitmapButton1";
			b7.MouseUp += new System.Windows.Forms.MouseEventHandler(this.on_unit_up);

			b8.Down=false;
			b8.Location = new System.Drawing.Point(72, 251);
			b8.Size = new System.Drawing.Size(26, 26);
			b8.Text = "bitmapButton1";
			b8.MouseUp += new System.Windows.Forms.MouseEventHandler(this.on_unit_up);

			this.FormBorderStyle =System.Windows.Forms.FormBorderStyle.None;
			Buttons = new BtnCastleBuild[9];
			Buttons[0] = b0;
			Buttons[1] = b1;
			Buttons[2] = b2;
			Buttons[3] = b3;
			Buttons[4] = b4;
			Buttons[5] = b5;
			Buttons[6] = b6;
			Buttons[7] = b7;
			Buttons[8] = b8;
			this.Controls.Add(b0);
			this.Controls.Add(b1);
			this.Controls.Add(b2);
			this.Controls.Add(b3);
			this.Controls.Add(b4);
			this.Controls.Add(b5);
			this.Controls.Add(b6);
			this.Controls.Add(b7);
			this.Controls.Add(b8);

			// The dynamic buttons are added before InitializeComponent adds the full-size
			// background picture. Controls added earlier sit higher in the z-order, so the buttons
			// stay above the picture.
			InitializeComponent();
			textCastleName.BackColor = System.Drawing.Color.FromArgb(245, 234, 195);
			// The name box reuses the login form's focus handlers.
			textCastleName.GotFocus += new System.EventHandler(ShGui.pLoginFrm.text_GotFocus);
			textCastleName.LostFocus += new System.EventHandler(ShGui.pLoginFrm.text_LostFocus);
		}

		protected override void Dispose( bool disposing )
		{
			base.Dispose( disposing );
		}

		#region Windows Form Designer generated code
		private void InitializeComponent()
		{
			System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(buildFrm)); 
 			this.pct = new System.Windows.Forms.PictureBox();
			this.label1 = new System.Windows.Forms.Label(); 
			this.closeBtn = new SanktrumControls.BitmapButton();
			this.btnRename = new SanktrumControls.BitmapButton();
			this.textCastleName = new System.Windows.Forms.TextBox();  
			this.btnUpgrade = new SanktrumControls.BitmapButton();
			this.btnBuild = new SanktrumControls.BitmapButton();
			this.descUnit = new System.Windows.Forms.TextBox();
			this.lblGold = new System.Windows.Forms.Label();
			// 
			// pct 
			// 
			this.pct.Size = new System.Drawing.Size(240, 320); 
			// 
			// label1 
			// 
			this.label1.Font = new System.Drawing.Font("Verdana", 8F , System.Drawing.FontStyle.Bold); 
			this.label1.Location = new System.Drawing.Point(64, 6); 
			this.label1.Size = new System.Drawing.Size(112, 14); 
			this.label1.Text = "Building menu"; 
			this.label1.TextAlign = System.Drawing.ContentAlignment.TopCenter; 
			// 
			// closeBtn 
			// 
			this.closeBtn.Down = false; 
			this.closeBtn.Image = (System.Drawing.Image)(resources.GetObject("closeBtn.Image")); 
			this.closeBtn.Location = new System.Drawing.Point(220, 4); 
			this.closeBtn.Size = new System.Drawing.Size(16, 16); 
			this.closeBtn.Text = "bitmapButton1"; 
			this.closeBtn.Click += new System.EventHandler(this.closeBtn_Click); 
			// 
			// btnRename 
			// 
			this.btnRename.Down = false; 
			this.btnRename.Image = (System.Drawing.Image)(resources.GetObject("btnRename.Image")); 
			this.btnRename.Location = new System.Drawing.Point(128, 43); 
			this.btnRename.Size = new System.Drawing.Size(104, 17); 
			this.btnRename.Text = "bitmapButton1"; 
			this.btnRename.Click += new System.EventHandler(this.btnRename_Click); 
			// 
			// textCastleName 
			// 
			this.textCastleName.Font = new System.Drawing.Font("Verdana", 6.75F ); 
			this.textCastleName.Location = new System.Drawing.Point(10, 42); 
			this.textCastleName.Size = new System.Drawing.Size(114, 18); 
			this.textCastleName.Text = "Abra Kadabra"; 
			// 
			// btnUpgrade 
			// 
			this.btnUpgrade.Down = false; 
			this.btnUpgrade.Image = (System.Drawing.Image)(resources.GetObject("btnUpgrade.Image")); 
			this.btnUpgrade.Location = new System.Drawing.Point(7, 281); 
			this.btnUpgrade.Size = new System.Drawing.Size(104, 17); 
			this.btnUpgrade.Text = "bitmapButton1"; 
			this.btnUpgrade.Click += new System.EventHandler(this.btnUpgrade_Click); 
			// 
			// btnBuild 
			// 
			this.btnBuild.Down = false; 
			this.btnBuild.Image = (System.Drawing.Image)(resources.GetObject("btnBuild.Image")); 
			this.btnBuild.Location = new System.Drawing.Point(7, 299); 
			this.btnBuild.Size = new System.Drawing.Size(104, 17); 
			this.btnBuild.Text = "bitmapButton2"; 
			this.btnBuild.Click += new System.EventHandler(this.btnBuild_Click); 
			// 
			// descUnit
			// 
			this.descUnit.Font = new System.Drawing.Font("Microsoft Sans Serif", 7F );
			this.descUnit.Location = new System.Drawing.Point(116, 208);
			this.descUnit.Multiline = true;
			this.descUnit.ScrollBars = System.Windows.Forms.ScrollBars.Vertical;
			this.descUnit.Size = new System.Drawing.Size(120, 108);
			this.descUnit.Text = "";
			// 
			// lblGold
			// 
			this.lblGold.Font = new System.Drawing.Font("Microsoft Sans Serif", 7F );
			this.lblGold.Location = new System.Drawing.Point(118, 194);
			this.lblGold.Size = new System.Drawing.Size(118, 12);
			this.lblGold.Text = "Your gold: 100$";
			 
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None; 
			this.ClientSize = new System.Drawing.Size(240, 320); 
			this.Controls.Add(this.lblGold);
			this.Controls.Add(this.descUnit);
			this.Controls.Add(this.btnBuild); 
			this.Controls.Add(this.btnUpgrade); 
			this.Controls.Add(this.textCastleName); 
			this.Controls.Add(this.btnRename); 
			this.Controls.Add(this.closeBtn); 
			this.Controls.Add(this.label1); 
			this.Controls.Add(this.pct); 
			this.Icon = (System.Drawing.Icon)(resources.GetObject("$this.Icon")); 
			this.Text = "Sanktrum.NET"; 
			this.Load += new System.EventHandler(this.buildFrm_Load); 

 }
		#endregion
		private void buildFrm_Load(object sender, System.EventArgs e)
		{
			this.WindowState = System.Windows.Forms.FormWindowState.Maximized;

			// The background comes from an embedded resource, and the frames are drawn straight
			// onto that bitmap.
			pct.Image = new Bitmap(this.GetType().Module.Assembly.GetManifestResourceStream("SanktrumNET.pics.mainback.gif"));
		
			Graphics g = Graphics.FromImage(pct.Image);
			// Frames the unit grid, whose rows span y=67 to 190.
			g.DrawRectangle(new Pen(Color.Black), new Rectangle(5,65,229,126));
			g.DrawRectangle(new Pen(Color.Black), new Rectangle(5,36,229,27));
			// Frames the slot grid, one pixel outside its 18..98 by 197..277 bounds.
			g.DrawRectangle(new Pen(Color.Black), new Rectangle(16,195,83,83));
		}

		private void closeBtn_Click(object sender, System.EventArgs e)
		{
			ShGui.pDrawFrm.Show();
			this.Hide();
		}

		private void BtnKeyUp(object sender, MouseEventArgs e)
		{
			// Only one grid button stays down at a time: every other pressed button, matched by
			// Tag, is released first.
			BtnUnitBuild b = (BtnUnitBuild)sender;
			// Drop the keyboard
			for(int i=0;i<16;i++)
				if((ShGui.BuildInfo[i].Tag!=b.Tag)&&(ShGui.BuildInfo[i].Down))
					ShGui.BuildInfo[i].Down = false;
			if(b.Down)
			{
				this.UnitIndex = b.Tag;
				this.UnitType = b.UnitType;
                // The description box shows the unit name, a blank line, then that type's entry in
                // SH.UnitDesc.
                this.descUnit.Text = SH.GetUnitString((byte)this.UnitType)+"\r\n\r\n"+SH.UnitDesc[this.UnitType];
			}
			else
			{
				this.UnitIndex = -1;
				this.UnitType = -1;
                this.descUnit.Text = "";
			}
		}

		private void btnRename_Click(object sender, System.EventArgs e)
		{
			// Runs the login form's lost-focus handler by hand, since clicking the button may not
			// move focus off the name box.
			ShGui.pLoginFrm.text_LostFocus(null, null);	

			if (SH.Castles[SH.SEL_X,SH.SEL_Y]!=null)
			{
				ushort x=0;
				ushort y=0;
				CTCPCmd pkt = new CTCPCmd(TCP_CMD.CMD_CHANGE_CASTLE_NAME);
                // The packet carries the castle's centre point computed from its type, not the raw
                // selected cell.
                SH.GetCastleCenter(SH.Castles[SH.SEL_X, SH.SEL_Y].type, SH.SEL_X, SH.SEL_Y, ref x, ref y);

				pkt.SetPW(1, 1, x);
				pkt.SetPW(1, 2, y);
				// The name is sent in the system default encoding with a trailing NUL byte. The
				// text box is then disabled and is not re-enabled anywhere in this form.
				pkt.Attach(Encoding.Default.GetBytes(this.textCastleName.Text+'\0'));
				this.textCastleName.Enabled = false;
				SH.tcp.Send(pkt);
			}

		}

		private void btnUpgrade_Click(object sender, System.EventArgs e)
		{
			// Button2 makes "No" the default answer.
			if(MessageBox.Show("Please confirm upgrading your structure to next level. \nAnswering yes mean that you will be able to build\nnew units, your structure will gain more defending capabilities\nand your income will increase. On other hand, \nyou cannot build any units while upgrading to next level.", 
                "Question", MessageBoxButtons.YesNo, 
                MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) == DialogResult.Yes)
			{
				CTCPCmd pkt = new CTCPCmd(TCP_CMD.CMD_CASTLE_UPGRADE);
				pkt.SetPW(1,1,this.X);
				pkt.SetPW(1,2,this.Y);
				SH.tcp.Send(pkt);
				ShGui.pDrawFrm.Show();
				this.Hide();
			}
		}
		/// <summary>
		/// Puts a slot back to its empty, released state without touching Gold.
		/// </summary>
		private void FuckButton(BtnCastleBuild b)
		{
			b.Down = false;
			b.UnitType = -1;
			b.UnitIndex = -1;
		}
		private void on_unit_up(object sender, System.Windows.Forms.MouseEventArgs e)
		{
			BtnCastleBuild b = (BtnCastleBuild)sender;
            if (b.Down)
            {
                // If no unit is selected in the grid, pressing a slot just resets it.
                if (this.UnitIndex >= 0)
                {
                    // With Gold 100 and a cost of 120, the result is -20, so the slot is reset and
                    // nothing is charged. A cost of exactly 100 is allowed and leaves Gold at 0.
                    if (this.Gold - ShGui.BuildInfo[this.UnitIndex].UnitCost < 0)
                    {
                        MessageBox.Show("You have not enough gold to build this unit!", "Attention");
                        FuckButton(b);
                        return;
                    }
                    this.Gold -= ShGui.BuildInfo[this.UnitIndex].UnitCost;
				    b.UnitIndex = this.UnitIndex;
				    b.UnitType = this.UnitType;
                    // Repaints the slot so it shows the unit it now holds.
                    b.Invalidate();
                }
                else FuckButton(b);
			}
			else
			{
				// Refunds the cost recorded on the slot itself, not the current grid selection.
				if (b.UnitIndex >= 0) // meaning was pressed before
					this.Gold += ShGui.BuildInfo[b.UnitIndex].UnitCost;
				b.UnitType = -1;
				b.UnitIndex = -1;
			}
		}

		private void btnBuild_Click(object sender, System.EventArgs e)
		{
			// Sends one build packet for each enabled slot that is down. The packet carries the
			// slot's own x and y and the unit type.
			for(int i=0;i<9;i++)
			{
				if((this.Buttons[i].Enabled)&&(this.Buttons[i].Down))
				{
					CTCPCmd pkt = new CTCPCmd(TCP_CMD.CMD_BUILD_UNIT);
					pkt.SetPW(1, 1, this.Buttons[i].x);
					pkt.SetPW(1, 2, this.Buttons[i].y);
					pkt.SetPB(2, 1, (byte)this.Buttons[i].UnitType);
					// For Type 10 the packet also carries the form's X and Y and repeats the unit
					// type in a third block.
					if(this.Type==10)
					{
						pkt.SetPW(2, 1, this.X); // castle X
						pkt.SetPW(2, 2, this.Y); // castle Y
						pkt.SetPB(3, 1, (byte)this.Buttons[i].UnitType);
					}
                    SH.tcp.Send(pkt);
				}
			}
			// The form returns to the draw form even when no slot was selected and nothing was
			// sent.
			ShGui.pDrawFrm.Show();
			this.Hide();
		}
	}
}
