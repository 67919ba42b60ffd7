/*
 * Draws and drives a 240x320 map screen for a turn-based strategy game client, with a slide-away
 * unit panel, a ten-row message log and context menus. The constructor loads sprite strips from
 * embedded resources into bitmaps. Draw composes one frame into the OffScreen bitmap through G and
 * then copies it to the window, reading units, castles, terrain and fog from SH. Mouse, key and
 * menu handlers change the selection or viewport and then redraw, or build CTCPCmd packets and
 * send them through SH.tcp. Other forms are opened by hiding this one.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using SanktrumControls;
using SolnevoControls = SanktrumControls;
using Solnevo = Sanktrum;
using Sanktrum.Shared;
using System.Xml;
using Sanktrum.TCP;
using Sanktrum.TransmitTypes;
using WinAPI;

namespace Sanktrum
{
	/// <summary>
	/// Nearly every field is a designer control or a bitmap cached by the constructor; Draw and
	/// DrawUnitPanel read the cached images on every frame.
	/// </summary>
	public class drawFrm : System.Windows.Forms.Form
	{
		public System.Windows.Forms.Panel panelBottom;
		public System.Windows.Forms.PictureBox pictureBox1;
		public SolnevoControls.BitmapButton btnOptions;
		public SolnevoControls.BitmapButton btnMiniMap;
		public System.Windows.Forms.Label lblAttack;
		public System.Windows.Forms.Label lblDefence;
		public System.Windows.Forms.Label lblTurns;
		public System.Windows.Forms.Label lblView;
		public System.Windows.Forms.Label lblPeople;
		public System.Windows.Forms.Label lblExp;
		public System.Windows.Forms.Label lblDesc;
		public System.Windows.Forms.MenuItem menuItem2;
		public SolnevoControls.BitmapButton btnArtBurn;
		public SolnevoControls.BitmapButton btnArtDrop;
		public SolnevoControls.BitmapButton btnArtUse;
		public System.Windows.Forms.Panel panelWait;
		public System.Windows.Forms.Label label1;
		/// <summary>
		/// Terrain strip of 24x24 tiles side by side; Draw picks a column with SH.Map[x,y]*24.
		/// ShadowMap is the same strip, used for cells where SH.Fog is 0.
		/// </summary>
		private System.Drawing.Bitmap Map;
		private SolnevoControls.BitmapButton btnPanelUp;
		public SolnevoControls.BitmapButton btnHide;
		private System.Drawing.Bitmap ShadowMap;
		/// <summary>
		/// Back buffer the same size as the client area; Draw renders into it through G and copies
		/// it to the screen in one call.
		/// </summary>
		private System.Drawing.Bitmap OffScreen;
		public System.Drawing.Bitmap[] Units;
		private System.Drawing.Bitmap[] ShadowUnits;
		private System.Drawing.Bitmap Castles;
		private System.Drawing.Bitmap ShadowCastles;
		private System.Drawing.Bitmap Forts;
		private System.Drawing.Bitmap Flags;
		private System.Drawing.Bitmap Art;
		/// <summary>
		/// Colour-key attributes for Flags, keyed on the strip's top-left pixel so that colour is
		/// not drawn.
		/// </summary>
		private System.Drawing.Imaging.ImageAttributes fla;
		private System.Drawing.Bitmap ShadowForts;
		/// <summary>
		/// fia, fias and fia_art follow the same top-left-pixel colour key pattern for the fort,
		/// fort shadow and ground artefact sprites.
		/// </summary>
		private System.Drawing.Imaging.ImageAttributes fia;
		private System.Drawing.Imaging.ImageAttributes fias;
		private System.Drawing.Imaging.ImageAttributes fia_art;
		private System.Drawing.Bitmap TerrainTypes;
		private System.Drawing.Bitmap Black;
		/// <summary>
		/// Graphics bound to OffScreen for the form's lifetime; every frame draws through it.
		/// </summary>
		public System.Drawing.Graphics G;
		private System.Drawing.Pen pen_green;
		private System.Drawing.Pen pen_dark_green;
		private System.Drawing.Pen pen_red;
		private System.Windows.Forms.PictureBox pctUnit;
		private System.Windows.Forms.PictureBox healthBox;
		private System.Drawing.Pen pen_yellow;
		private System.Drawing.Pen pen_black;
		private System.Drawing.Font font;
		/// <summary>
		/// Pointer position from the last MouseDown, or from the last MouseMove that scrolled at
		/// least one cell; drag scrolling measures from here.
		/// </summary>
		private int mouse_x;
		private System.Windows.Forms.PictureBox pctFlag;
		public SolnevoControls.BitmapButton btnARight;
		public SolnevoControls.BitmapButton btnALeft;
		public SolnevoControls.BitmapButton btnSentry;
		public SolnevoControls.BitmapButton btnSLeft;
		public SolnevoControls.BitmapButton btnSRight;
		public System.Windows.Forms.MenuItem mu_1;
		public System.Windows.Forms.MenuItem mu_2;
		public System.Windows.Forms.MenuItem mu_3;
		private System.Windows.Forms.MenuItem mu_scroll;
		public System.Windows.Forms.ContextMenu menu;
		public System.Windows.Forms.MenuItem mu_exit;
		public SolnevoControls.BitmapButton btnAbility;
		public SolnevoControls.BitmapButton btnMsg;
		public System.Windows.Forms.MenuItem mu_letter;
		private System.Windows.Forms.MenuItem menuItem1;
		private System.Windows.Forms.MenuItem menuItem3;
		private System.Windows.Forms.MenuItem menuItem4;
		private System.Windows.Forms.MenuItem menuItem5;
		private System.Windows.Forms.MenuItem menuItem6;
		public System.Windows.Forms.Panel panelLog;
		/// <summary>
		/// Unit shown in the panel on the previous Draw; comparing against it detects a change of
		/// selected unit.
		/// </summary>
		private TransmitTypes.Unit prev_unit;
		private System.Windows.Forms.PictureBox pictureBox2;
		private SolnevoControls.BitmapButton bitmapButton1;
		private SolnevoControls.BitmapButton bitmapButton2;
		private SolnevoControls.BitmapButton btnlog1;
		private SolnevoControls.BitmapButton btnlog2;
		private SolnevoControls.BitmapButton btnlog3;
		private SolnevoControls.BitmapButton btnlog4;
		private SolnevoControls.BitmapButton btnlog5;
		private SolnevoControls.BitmapButton btnlog6;
		private SolnevoControls.BitmapButton btnlog7;
		private SolnevoControls.BitmapButton btnlog8;
		private SolnevoControls.BitmapButton btnlog9;
		private SolnevoControls.BitmapButton btnlog10;
		/// <summary>
		/// Ten log row buttons, with log_lbls and log_lines holding the matching labels and
		/// entries; all three share the index stored in each control's Tag.
		/// </summary>
		public SolnevoControls.BitmapButton[] log_btns;
		private SolnevoControls.SenseLabel lbllog1;
		private SolnevoControls.SenseLabel lbllog2;
		private SolnevoControls.SenseLabel lbllog3;
		private SolnevoControls.SenseLabel lbllog4;
		private SolnevoControls.SenseLabel lbllog5;
		private SolnevoControls.SenseLabel lbllog6;
		private SolnevoControls.SenseLabel lbllog7;
		private SolnevoControls.SenseLabel lbllog8;
		private SolnevoControls.SenseLabel lbllog9;
		private SolnevoControls.SenseLabel lbllog10;
		public SolnevoControls.SenseLabel[] log_lbls;
		public Shared.LogLine[] log_lines;
		public System.Windows.Forms.Label lblPages;
		public System.Drawing.Bitmap log_btn_letter;
		public System.Drawing.Bitmap log_btn_notice;
		public System.Drawing.Bitmap log_btn_combat;
		public System.Windows.Forms.TextBox log_details;
		private System.Windows.Forms.MenuItem mu_buildings;
		private System.Windows.Forms.ContextMenu minermenu;
		private System.Windows.Forms.MenuItem mu_laymine;
		private System.Windows.Forms.MenuItem mu_shoot;
		private int mouse_y;
		public BtnArtefact b0;
		public BtnArtefact b1;
		public System.Windows.Forms.MenuItem mu_ai;
		private System.Windows.Forms.MenuItem menuItem7;
		private System.Windows.Forms.MenuItem mu_ut_disband;
		private System.Windows.Forms.MenuItem mu_ut_powerup;
		private System.Windows.Forms.MenuItem menuItem8;
		private System.Windows.Forms.MenuItem menuItem9;
		private System.Windows.Forms.MenuItem menuItem10;
		private System.Windows.Forms.MenuItem menuItem11;
		private System.Windows.Forms.MenuItem menuItem12;
		public System.Windows.Forms.MenuItem mu_test_combat;
		public System.Windows.Forms.MenuItem mu_vote;
		private System.Windows.Forms.MenuItem menuItem13;
        private MenuItem menuItem14;
        private MenuItem menuItem15;
        private MenuItem menuItem16;
        private MenuItem menuItem17;
        /// <summary>
        /// Holds b0 and b1 for access by index.
        /// </summary>
        public BtnArtefact[] barts;

		/// <summary>
		/// b0 and b1 are built before InitializeComponent because InitializeComponent adds them to
		/// panelBottom. Everything that touches healthBox, pctFlag or the log controls comes after
		/// it, because those controls are created there.
		/// </summary>
		public drawFrm()
		{
			b0 = new BtnArtefact(new Rectangle(185,64,14,2));
			b0.Location=new Point(170,26);
			b0.Size=new Size(33,33);
			b0.MouseUp+=new MouseEventHandler(btn_artefact_Click);

			b1 = new BtnArtefact(new Rectangle(210,64,14,2));
			b1.Location=new Point(205,26);
			b1.Size=new Size(33,33);
			b1.MouseUp+=new MouseEventHandler(btn_artefact_Click);

			barts = new BtnArtefact[2];
			barts[0]=b0;
			barts[1]=b1;
			
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();

			// Each sprite is read from an embedded resource stream; a missing resource name makes
			// the constructor fail.
			Map = new System.Drawing.Bitmap(this.GetType().Module.Assembly.GetManifestResourceStream("FenleVan.pics.all-terrain-in-line.gif"));
            Black = new System.Drawing.Bitmap(this.GetType().Module.Assembly.GetManifestResourceStream("FenleVan.pics.black.gif"));

			ShadowMap = new System.Drawing.Bitmap(this.GetType().Module.Assembly.GetManifestResourceStream("FenleVan.pics.all-terrain-in-line-shadow.gif"));
			Castles = new System.Drawing.Bitmap(this.GetType().Module.Assembly.GetManifestResourceStream("FenleVan.pics.castles.gif"));
			ShadowCastles = new System.Drawing.Bitmap(this.GetType().Module.Assembly.GetManifestResourceStream("FenleVan.pics.castles_shadow.gif"));
			Forts = new System.Drawing.Bitmap(this.GetType().Module.Assembly.GetManifestResourceStream("FenleVan.pics.forts.gif"));
			fia = new System.Drawing.Imaging.ImageAttributes();
			// SetColorKey with the same low and high colour turns exactly that one colour
			// transparent when the image is drawn with fia.
			fia.SetColorKey(Forts.GetPixel(0,0),Forts.GetPixel(0,0));
			ShadowForts = new System.Drawing.Bitmap(this.GetType().Module.Assembly.GetManifestResourceStream("FenleVan.pics.forts-shadow.gif"));
			fias = new System.Drawing.Imaging.ImageAttributes();
			fias.SetColorKey(ShadowForts.GetPixel(0,0),Forts.GetPixel(0,0));
			Flags = new System.Drawing.Bitmap(this.GetType().Module.Assembly.GetManifestResourceStream("FenleVan.pics.flags.gif"));
			fla = new System.Drawing.Imaging.ImageAttributes();
			fla.SetColorKey(Flags.GetPixel(0,0),Flags.GetPixel(0,0));
			Art = new System.Drawing.Bitmap(this.GetType().Module.Assembly.GetManifestResourceStream("FenleVan.pics.artefact_ground_box.gif"));
			fia_art = new System.Drawing.Imaging.ImageAttributes();
			fia_art.SetColorKey(Art.GetPixel(0,0),Art.GetPixel(0,0));
			TerrainTypes = new System.Drawing.Bitmap(this.GetType().Module.Assembly.GetManifestResourceStream("FenleVan.pics.terraintypes.gif"));

            // 240x320 matches ClientSize, so one blit at 0,0 covers the whole form.
            OffScreen = new System.Drawing.Bitmap(240, 320);
			G = Graphics.FromImage(OffScreen);
			// Seventeen unit sprites; Draw and DrawUnitPanel index these arrays with
			// (int)unit.type, so a type value of 17 or more would be out of range.
			Units = new Bitmap[17];
			ShadowUnits = new Bitmap[17];

            for (int i = 0; i < 17;i++ )
            {
                Units[i] = new System.Drawing.Bitmap(this.GetType().Module.Assembly.GetManifestResourceStream("FenleVan.units.unit_" + i.ToString() + ".gif"));
                ShadowUnits[i] = new System.Drawing.Bitmap(this.GetType().Module.Assembly.GetManifestResourceStream("FenleVan.units.unit_s" + i.ToString() + ".gif"));
            }
			pen_green	= new Pen(System.Drawing.Color.Lime);
			pen_dark_green	= new Pen(System.Drawing.Color.Green);
			pen_red		= new Pen(System.Drawing.Color.Red);
			pen_yellow	= new Pen(System.Drawing.Color.Yellow);
			pen_black	= new Pen(System.Drawing.Color.Black);
			
			// A 26x1 canvas; DrawUnitPanel paints the health line on it.
			healthBox.Image		= new Bitmap(26,1);
			font = new Font("Times New Roman",5,System.Drawing.FontStyle.Regular);

			// The flag box starts with the first 30-pixel column of the Flags strip. DrawFlag
			// repaints it later.
			pctFlag.Image		= new Bitmap(30,30);
			Graphics g			= Graphics.FromImage(pctFlag.Image);
			g.DrawImage(Flags,new Rectangle(0,0,30,30),0,0,30,30,GraphicsUnit.Pixel,fla);

			log_btns = new BitmapButton[10];
			log_btns[0]=btnlog1;
			log_btns[1]=btnlog2;
			log_btns[2]=btnlog3;
			log_btns[3]=btnlog4;
			log_btns[4]=btnlog5;
			log_btns[5]=btnlog6;
			log_btns[6]=btnlog7;
			log_btns[7]=btnlog8;
			log_btns[8]=btnlog9;
			log_btns[9]=btnlog10;

			log_lbls = new SenseLabel[10];
			log_lbls[0]=lbllog1;
			log_lbls[1]=lbllog2;
			log_lbls[2]=lbllog3;
			log_lbls[3]=lbllog4;
			log_lbls[4]=lbllog5;
			log_lbls[5]=lbllog6;
			log_lbls[6]=lbllog7;
			log_lbls[7]=lbllog8;
			log_lbls[8]=lbllog9;
			log_lbls[9]=lbllog10;

			log_lines = new Shared.LogLine[10];

			for (int i=0;i<10;i++)
			{
				// The Tag indexes are what lbllog8_Click and btnlog1_Click read to learn which of
				// the ten rows was clicked.
				log_lbls[i].Tag=i;
				log_btns[i].Tag=i;
			}

			log_btn_letter = new System.Drawing.Bitmap(this.GetType().Module.Assembly.GetManifestResourceStream("FenleVan.pics.log_btn_letter.gif"));
			log_btn_notice = new System.Drawing.Bitmap(this.GetType().Module.Assembly.GetManifestResourceStream("FenleVan.pics.log_btn_notice.gif"));
			log_btn_combat = new System.Drawing.Bitmap(this.GetType().Module.Assembly.GetManifestResourceStream("FenleVan.pics.log_btn_combat.gif"));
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
			System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(drawFrm));
			this.panelBottom = new System.Windows.Forms.Panel();
			this.btnSRight = new SolnevoControls.BitmapButton();
			this.btnSLeft = new SolnevoControls.BitmapButton();
			this.pctFlag = new System.Windows.Forms.PictureBox();
			this.healthBox = new System.Windows.Forms.PictureBox();
			this.pctUnit = new System.Windows.Forms.PictureBox();
			this.btnArtUse = new SolnevoControls.BitmapButton();
			this.btnArtDrop = new SolnevoControls.BitmapButton();
			this.btnArtBurn = new SolnevoControls.BitmapButton();
			this.btnARight = new SolnevoControls.BitmapButton();
			this.btnALeft = new SolnevoControls.BitmapButton();
			this.lblDesc = new System.Windows.Forms.Label();
			this.lblExp = new System.Windows.Forms.Label();
			this.lblPeople = new System.Windows.Forms.Label();
			this.lblView = new System.Windows.Forms.Label();
			this.lblTurns = new System.Windows.Forms.Label();
			this.lblDefence = new System.Windows.Forms.Label();
			this.lblAttack = new System.Windows.Forms.Label();
			this.btnHide = new SolnevoControls.BitmapButton();
			this.btnSentry = new SolnevoControls.BitmapButton();
			this.btnMsg = new SolnevoControls.BitmapButton();
			this.btnAbility = new SolnevoControls.BitmapButton();
			this.btnMiniMap = new SolnevoControls.BitmapButton();
			this.btnOptions = new SolnevoControls.BitmapButton();
			this.pictureBox1 = new System.Windows.Forms.PictureBox();
			this.menu = new System.Windows.Forms.ContextMenu();
            this.menuItem8 = new System.Windows.Forms.MenuItem();
            this.menuItem9 = new System.Windows.Forms.MenuItem();
            this.menuItem10 = new System.Windows.Forms.MenuItem();
            this.menuItem11 = new System.Windows.Forms.MenuItem();
            this.menuItem12 = new System.Windows.Forms.MenuItem();
            this.mu_test_combat = new System.Windows.Forms.MenuItem();
			this.mu_vote = new System.Windows.Forms.MenuItem();
			this.menuItem7 = new System.Windows.Forms.MenuItem();
			this.mu_ut_disband = new System.Windows.Forms.MenuItem();
			this.mu_ut_powerup = new System.Windows.Forms.MenuItem();
			this.mu_scroll = new System.Windows.Forms.MenuItem();
			this.mu_1 = new System.Windows.Forms.MenuItem();
			this.mu_2 = new System.Windows.Forms.MenuItem();
			this.mu_3 = new System.Windows.Forms.MenuItem();
			this.mu_buildings = new System.Windows.Forms.MenuItem();
			this.mu_letter = new System.Windows.Forms.MenuItem();
			this.menuItem1 = new System.Windows.Forms.MenuItem();
            this.menuItem14 = new System.Windows.Forms.MenuItem();
            this.menuItem15 = new System.Windows.Forms.MenuItem();
            this.menuItem13 = new System.Windows.Forms.MenuItem();
			this.mu_ai = new System.Windows.Forms.MenuItem();
			this.menuItem6 = new System.Windows.Forms.MenuItem();
			this.menuItem3 = new System.Windows.Forms.MenuItem();
			this.menuItem4 = new System.Windows.Forms.MenuItem();
			this.menuItem5 = new System.Windows.Forms.MenuItem();
			this.mu_exit = new System.Windows.Forms.MenuItem();
			this.panelWait = new System.Windows.Forms.Panel();
			this.label1 = new System.Windows.Forms.Label();
			this.btnPanelUp = new SolnevoControls.BitmapButton();
			this.panelLog = new System.Windows.Forms.Panel();
			this.lblPages = new System.Windows.Forms.Label();
			this.lbllog10 = new SolnevoControls.SenseLabel();
			this.lbllog9 = new SolnevoControls.SenseLabel();
			this.lbllog8 = new SolnevoControls.SenseLabel();
			this.lbllog7 = new SolnevoControls.SenseLabel();
			this.lbllog6 = new SolnevoControls.SenseLabel();
			this.lbllog5 = new SolnevoControls.SenseLabel();
			this.lbllog4 = new SolnevoControls.SenseLabel();
			this.lbllog3 = new SolnevoControls.SenseLabel();
			this.lbllog2 = new SolnevoControls.SenseLabel();
			this.lbllog1 = new SolnevoControls.SenseLabel();
			this.btnlog10 = new SolnevoControls.BitmapButton();
			this.btnlog9 = new SolnevoControls.BitmapButton();
			this.btnlog8 = new SolnevoControls.BitmapButton();
			this.btnlog7 = new SolnevoControls.BitmapButton();
			this.btnlog6 = new SolnevoControls.BitmapButton();
			this.btnlog5 = new SolnevoControls.BitmapButton();
			this.btnlog4 = new SolnevoControls.BitmapButton();
			this.btnlog3 = new SolnevoControls.BitmapButton();
			this.btnlog2 = new SolnevoControls.BitmapButton();
			this.btnlog1 = new SolnevoControls.BitmapButton();
			this.log_details = new System.Windows.Forms.TextBox();
			this.bitmapButton2 = new SolnevoControls.BitmapButton();
			this.bitmapButton1 = new SolnevoControls.BitmapButton();
			this.pictureBox2 = new System.Windows.Forms.PictureBox();
			this.minermenu = new System.Windows.Forms.ContextMenu();
			this.mu_laymine = new System.Windows.Forms.MenuItem();
			this.mu_shoot = new System.Windows.Forms.MenuItem();
			this.menuItem16 = new System.Windows.Forms.MenuItem();
			this.menuItem17 = new System.Windows.Forms.MenuItem();
			// 
			// panelBottom
			// 
			this.panelBottom.BackColor = System.Drawing.Color.Black;
			this.panelBottom.Controls.Add(this.b0);
			this.panelBottom.Controls.Add(this.b1);
			this.panelBottom.Controls.Add(this.btnSRight);
			this.panelBottom.Controls.Add(this.btnSLeft);
			this.panelBottom.Controls.Add(this.pctFlag);
			this.panelBottom.Controls.Add(this.healthBox);
			this.panelBottom.Controls.Add(this.pctUnit);
			this.panelBottom.Controls.Add(this.btnArtUse);
			this.panelBottom.Controls.Add(this.btnArtDrop);
			this.panelBottom.Controls.Add(this.btnArtBurn);
			this.panelBottom.Controls.Add(this.btnARight);
			this.panelBottom.Controls.Add(this.btnALeft);
			this.panelBottom.Controls.Add(this.lblDesc);
			this.panelBottom.Controls.Add(this.lblExp);
			this.panelBottom.Controls.Add(this.lblPeople);
			this.panelBottom.Controls.Add(this.lblView);
			this.panelBottom.Controls.Add(this.lblTurns);
			this.panelBottom.Controls.Add(this.lblDefence);
			this.panelBottom.Controls.Add(this.lblAttack);
			this.panelBottom.Controls.Add(this.btnHide);
			this.panelBottom.Controls.Add(this.btnSentry);
			this.panelBottom.Controls.Add(this.btnMsg);
			this.panelBottom.Controls.Add(this.btnAbility);
			this.panelBottom.Controls.Add(this.btnMiniMap);
			this.panelBottom.Controls.Add(this.btnOptions);
			this.panelBottom.Controls.Add(this.pictureBox1);
			this.panelBottom.Location = new System.Drawing.Point(0, 240);
			this.panelBottom.Size = new System.Drawing.Size(240, 80);
			// 
			// btnSRight
			// 
			this.btnSRight.Down = false;
			this.btnSRight.Enabled = false;
			this.btnSRight.Image = ((System.Drawing.Image)(resources.GetObject("btnSRight.Image")));
			this.btnSRight.Location = new System.Drawing.Point(39, 58);
			this.btnSRight.Size = new System.Drawing.Size(9, 17);
			this.btnSRight.Text = "bitmapButton1";
			this.btnSRight.Click += new System.EventHandler(this.btnSRight_Click);
			// 
			// btnSLeft
			// 
			this.btnSLeft.Down = false;
			this.btnSLeft.Enabled = false;
			this.btnSLeft.Image = ((System.Drawing.Image)(resources.GetObject("btnSLeft.Image")));
			this.btnSLeft.Location = new System.Drawing.Point(5, 58);
			this.btnSLeft.Size = new System.Drawing.Size(9, 17);
			this.btnSLeft.Text = "bitmapButton1";
			this.btnSLeft.Click += new System.EventHandler(this.btnSLeft_Click);
			// 
			// pctFlag
			// 
			this.pctFlag.Location = new System.Drawing.Point(3, 6);
			this.pctFlag.Size = new System.Drawing.Size(30, 30);
			// 
			// healthBox
			// 
			this.healthBox.Location = new System.Drawing.Point(37, 35);
			this.healthBox.Size = new System.Drawing.Size(26, 1);
			// 
			// pctUnit
			// 
			this.pctUnit.Location = new System.Drawing.Point(38, 7);
			this.pctUnit.Size = new System.Drawing.Size(24, 24);
			// 
			// btnArtUse
			// 
			this.btnArtUse.Down = false;
			this.btnArtUse.Enabled = false;
			this.btnArtUse.Image = ((System.Drawing.Image)(resources.GetObject("btnArtUse.Image")));
			this.btnArtUse.Location = new System.Drawing.Point(198, 10);
			this.btnArtUse.Size = new System.Drawing.Size(13, 12);
			this.btnArtUse.Text = "bitmapButton2";
			this.btnArtUse.MouseUp += new System.Windows.Forms.MouseEventHandler(this.btnArtUse_Click);
			// 
			// btnArtDrop
			// 
			this.btnArtDrop.Down = false;
			this.btnArtDrop.Enabled = false;
			this.btnArtDrop.Image = ((System.Drawing.Image)(resources.GetObject("btnArtDrop.Image")));
			this.btnArtDrop.Location = new System.Drawing.Point(177, 10);
			this.btnArtDrop.Size = new System.Drawing.Size(13, 12);
			this.btnArtDrop.Text = "bitmapButton2";
			this.btnArtDrop.MouseUp += new System.Windows.Forms.MouseEventHandler(this.btnArtDrop_Click);
			// 
			// btnArtBurn
			// 
			this.btnArtBurn.Down = false;
			this.btnArtBurn.Enabled = false;
			this.btnArtBurn.Image = ((System.Drawing.Image)(resources.GetObject("btnArtBurn.Image")));
			this.btnArtBurn.Location = new System.Drawing.Point(219, 10);
			this.btnArtBurn.Size = new System.Drawing.Size(13, 12);
			this.btnArtBurn.Text = "bitmapButton1";
			this.btnArtBurn.MouseUp += new System.Windows.Forms.MouseEventHandler(this.btnArtBurn_Click);
			// 
			// btnARight
			// 
			this.btnARight.Down = false;
			this.btnARight.Enabled = false;
			this.btnARight.Image = ((System.Drawing.Image)(resources.GetObject("btnARight.Image")));
			this.btnARight.Location = new System.Drawing.Point(228, 62);
			this.btnARight.Size = new System.Drawing.Size(9, 17);
			this.btnARight.Text = "bitmapButton1";
			this.btnARight.Click += new System.EventHandler(this.btnARight_Click);
			// 
			// btnALeft
			// 
			this.btnALeft.Down = false;
			this.btnALeft.Enabled = false;
			this.btnALeft.Image = ((System.Drawing.Image)(resources.GetObject("btnALeft.Image")));
			this.btnALeft.Location = new System.Drawing.Point(172, 62);
			this.btnALeft.Size = new System.Drawing.Size(9, 17);
			this.btnALeft.Text = "bitmapButton1";
			this.btnALeft.Click += new System.EventHandler(this.btnALeft_Click);
			// 
			// lblDesc
			// 
			this.lblDesc.Font = new System.Drawing.Font("Verdana", 6F, System.Drawing.FontStyle.Regular);
			this.lblDesc.ForeColor = System.Drawing.Color.White;
			this.lblDesc.Location = new System.Drawing.Point(2, 41);
			this.lblDesc.Size = new System.Drawing.Size(164, 10);
			// 
			// lblExp
			// 
			this.lblExp.Font = new System.Drawing.Font("Verdana", 6F, System.Drawing.FontStyle.Regular);
			this.lblExp.ForeColor = System.Drawing.Color.White;
			this.lblExp.Location = new System.Drawing.Point(128, 26);
			this.lblExp.Size = new System.Drawing.Size(38, 10);
			this.lblExp.Text = "255/255";
			this.lblExp.Visible = false;
			// 
			// lblPeople
			// 
			this.lblPeople.Font = new System.Drawing.Font("Verdana", 6F, System.Drawing.FontStyle.Regular);
			this.lblPeople.ForeColor = System.Drawing.Color.White;
			this.lblPeople.Location = new System.Drawing.Point(128, 16);
			this.lblPeople.Size = new System.Drawing.Size(38, 10);
			this.lblPeople.Text = "255/255";
			this.lblPeople.Visible = false;
			// 
			// lblView
			// 
			this.lblView.Font = new System.Drawing.Font("Verdana", 6F, System.Drawing.FontStyle.Regular);
			this.lblView.ForeColor = System.Drawing.Color.White;
			this.lblView.Location = new System.Drawing.Point(128, 6);
			this.lblView.Size = new System.Drawing.Size(38, 10);
			this.lblView.Text = "255/255";
			this.lblView.Visible = false;
			// 
			// lblTurns
			// 
			this.lblTurns.Font = new System.Drawing.Font("Verdana", 6F, System.Drawing.FontStyle.Regular);
			this.lblTurns.ForeColor = System.Drawing.Color.White;
			this.lblTurns.Location = new System.Drawing.Point(76, 26);
			this.lblTurns.Size = new System.Drawing.Size(38, 10);
			this.lblTurns.Text = "255/255";
			this.lblTurns.Visible = false;
			// 
			// lblDefence
			// 
			this.lblDefence.Font = new System.Drawing.Font("Verdana", 6F, System.Drawing.FontStyle.Regular);
			this.lblDefence.ForeColor = System.Drawing.Color.White;
			this.lblDefence.Location = new System.Drawing.Point(76, 16);
			this.lblDefence.Size = new System.Drawing.Size(38, 10);
			this.lblDefence.Text = "255/255";
			this.lblDefence.Visible = false;
			// 
			// lblAttack
			// 
			this.lblAttack.Font = new System.Drawing.Font("Verdana", 6F, System.Drawing.FontStyle.Regular);
			this.lblAttack.ForeColor = System.Drawing.Color.White;
			this.lblAttack.Location = new System.Drawing.Point(76, 6);
			this.lblAttack.Size = new System.Drawing.Size(38, 10);
			this.lblAttack.Text = "255/255";
			this.lblAttack.Visible = false;
			// 
			// btnHide
			// 
			this.btnHide.Down = false;
			this.btnHide.Enabled = false;
			this.btnHide.Image = ((System.Drawing.Image)(resources.GetObject("btnHide.Image")));
			this.btnHide.Location = new System.Drawing.Point(119, 55);
			this.btnHide.Size = new System.Drawing.Size(23, 23);
			this.btnHide.Text = "bitmapButton1";
			this.btnHide.Click += new System.EventHandler(this.bitmapButton6_Click);
			// 
			// btnSentry
			// 
			this.btnSentry.Down = false;
			this.btnSentry.Enabled = false;
			this.btnSentry.Image = ((System.Drawing.Image)(resources.GetObject("btnSentry.Image")));
			this.btnSentry.Location = new System.Drawing.Point(15, 55);
			this.btnSentry.Size = new System.Drawing.Size(23, 23);
			this.btnSentry.Text = "bitmapButton1";
			this.btnSentry.Click += new System.EventHandler(this.btnSentry_Click);
			// 
			// btnMsg
			// 
			this.btnMsg.Down = false;
			this.btnMsg.Enabled = false;
			this.btnMsg.FixedClick = true;
			this.btnMsg.Image = ((System.Drawing.Image)(resources.GetObject("btnMsg.Image")));
			this.btnMsg.Location = new System.Drawing.Point(73, 55);
			this.btnMsg.Size = new System.Drawing.Size(23, 23);
			this.btnMsg.Text = "bitmapButton1";
			this.btnMsg.MouseUp += new System.Windows.Forms.MouseEventHandler(this.btnMsg_Click);
			// 
			// btnAbility
			// 
			this.btnAbility.Down = false;
			this.btnAbility.Enabled = false;
			this.btnAbility.FixedClick = true;
			this.btnAbility.Image = ((System.Drawing.Image)(resources.GetObject("btnAbility.Image")));
			this.btnAbility.Location = new System.Drawing.Point(50, 55);
			this.btnAbility.Size = new System.Drawing.Size(23, 23);
			this.btnAbility.Text = "bitmapButton1";
			this.btnAbility.MouseUp += new System.Windows.Forms.MouseEventHandler(this.btnAbility_MouseUp);
			// 
			// btnMiniMap
			// 
			this.btnMiniMap.Down = false;
			this.btnMiniMap.Enabled = false;
			this.btnMiniMap.Image = ((System.Drawing.Image)(resources.GetObject("btnMiniMap.Image")));
			this.btnMiniMap.Location = new System.Drawing.Point(96, 55);
			this.btnMiniMap.Size = new System.Drawing.Size(23, 23);
			this.btnMiniMap.Text = "bitmapButton1";
			this.btnMiniMap.Click += new System.EventHandler(this.btnMiniMap_Click);
			// 
			// btnOptions
			// 
			this.btnOptions.Down = false;
			this.btnOptions.Enabled = false;
			this.btnOptions.Image = ((System.Drawing.Image)(resources.GetObject("btnOptions.Image")));
			this.btnOptions.Location = new System.Drawing.Point(142, 55);
			this.btnOptions.Size = new System.Drawing.Size(23, 23);
			this.btnOptions.Text = "bitmapButton1";
			this.btnOptions.Click += new System.EventHandler(this.btnOptions_Click);
			// 
			// pictureBox1
			// 
			this.pictureBox1.Image = ((System.Drawing.Image)(resources.GetObject("pictureBox1.Image")));
			this.pictureBox1.Size = new System.Drawing.Size(240, 80);
			// 
			// menu
			// 
			this.menu.MenuItems.Add(this.menuItem8);
			this.menu.MenuItems.Add(this.menuItem7);
			this.menu.MenuItems.Add(this.mu_buildings);
			this.menu.MenuItems.Add(this.mu_letter);
			this.menu.MenuItems.Add(this.menuItem1);
			this.menu.MenuItems.Add(this.mu_exit);
			// 
			// menuItem8
			// 
			this.menuItem8.MenuItems.Add(this.menuItem9);
			this.menuItem8.MenuItems.Add(this.menuItem10);
			this.menuItem8.MenuItems.Add(this.menuItem11);
			this.menuItem8.MenuItems.Add(this.menuItem12);
			this.menuItem8.MenuItems.Add(this.mu_test_combat);
			this.menuItem8.MenuItems.Add(this.mu_vote);
			this.menuItem8.Text = "Options";
			// 
			// menuItem9
			// 
			this.menuItem9.Text = "Set user password";
			this.menuItem9.Click += new System.EventHandler(this.menuItem9_Click);
			// 
			// menuItem10
			// 
			this.menuItem10.Text = "Your personal data";
			this.menuItem10.Click += new System.EventHandler(this.menuItem10_Click);
			// 
			// menuItem11
			// 
			this.menuItem11.Text = "-";
			// 
			// menuItem12
			// 
			this.menuItem12.Text = "Surrender this party";
			this.menuItem12.Click += new System.EventHandler(this.menuItem12_Click);
			// 
			// mu_test_combat
			// 
			this.mu_test_combat.Text = "Test combat mode";
			this.mu_test_combat.Click += new System.EventHandler(this.menuItem13_Click);
			// 
			// mu_vote
			// 
			this.mu_vote.Text = "Vote for end this party";
			this.mu_vote.Click += new System.EventHandler(this.mu_vote_Click);
			// 
			// menuItem7
			// 
			this.menuItem7.MenuItems.Add(this.mu_ut_disband);
			this.menuItem7.MenuItems.Add(this.mu_ut_powerup);
			this.menuItem7.MenuItems.Add(this.mu_scroll);
			this.menuItem7.Text = "Units";
			// 
			// mu_ut_disband
			// 
			this.mu_ut_disband.Text = "Disband this unit";
			this.mu_ut_disband.Click += new System.EventHandler(this.mu_ut_disband_Click);
			// 
			// mu_ut_powerup
			// 
			this.mu_ut_powerup.Text = "Powerup this unit";
			this.mu_ut_powerup.Click += new System.EventHandler(this.mu_ut_powerup_Click);
			// 
			// mu_scroll
			// 
			this.mu_scroll.MenuItems.Add(this.mu_1);
			this.mu_scroll.MenuItems.Add(this.mu_2);
			this.mu_scroll.MenuItems.Add(this.mu_3);
			this.mu_scroll.Text = "Scroll units";
			// 
			// mu_1
			// 
			this.mu_1.Text = "All units";
			this.mu_1.Click += new System.EventHandler(this.mu_1_Click);
			// 
			// mu_2
			// 
			this.mu_2.Text = "Only your units";
			this.mu_2.Click += new System.EventHandler(this.mu_2_Click);
			// 
			// mu_3
			// 
			this.mu_3.Checked = true;
			this.mu_3.Text = "Only your ready units";
			this.mu_3.Click += new System.EventHandler(this.mu_3_Click);
			// 
			// mu_buildings
			// 
			this.mu_buildings.Text = "Buildings menu";
			this.mu_buildings.Click += new System.EventHandler(this.mu_buildings_Click);
			// 
			// mu_letter
			// 
			this.mu_letter.Text = "Messenger";
			this.mu_letter.Click += new System.EventHandler(this.mu_letter_Click);
			// 
			// menuItem1
			// 

            this.menuItem1.MenuItems.Add(this.menuItem14);
            this.menuItem1.MenuItems.Add(this.menuItem13);
            this.menuItem1.MenuItems.Add(this.menuItem17);
            this.menuItem1.MenuItems.Add(this.menuItem15);
			this.menuItem1.MenuItems.Add(this.mu_ai);
			this.menuItem1.MenuItems.Add(this.menuItem6);
			this.menuItem1.MenuItems.Add(this.menuItem16);
			this.menuItem1.MenuItems.Add(this.menuItem3);
			this.menuItem1.MenuItems.Add(this.menuItem4);
			this.menuItem1.MenuItems.Add(this.menuItem5);
			this.menuItem1.Text = "Get info about...";


            this.menuItem14.Text = "Financial report";
            this.menuItem14.Click += new System.EventHandler(this.menuItem14_Click);


            this.menuItem15.Text = "This party ratings";
            this.menuItem15.Click += new System.EventHandler(this.menuItem15_Click);
            this.menuItem13.Text = "Your profit info";
            this.menuItem13.Click += new System.EventHandler(this.menuItem13_Click_1);



			this.mu_ai.Text = "This artefact";
			this.mu_ai.Click += new System.EventHandler(this.mu_ai_Click);
			// 
			// menuItem6
			// 
			this.menuItem6.Text = "Your vacation";
			this.menuItem6.Click += new System.EventHandler(this.menuItem6_Click);
			// 
			// menuItem3
			// 
			this.menuItem3.Text = "Nearest tick";
			this.menuItem3.Click += new System.EventHandler(this.menuItem3_Click);
			// 
			// menuItem4
			// 
			this.menuItem4.Text = "Nearest turn";
			this.menuItem4.Click += new System.EventHandler(this.menuItem4_Click);
			// 
			// menuItem5
			// 
			this.menuItem5.Text = "This unit nearest turn";
			this.menuItem5.Click += new System.EventHandler(this.menuItem5_Click);
			// 
			// mu_exit
			// 
			this.mu_exit.Text = "Exit";
			this.mu_exit.Click += new System.EventHandler(this.menuItem1_Click);
			// 
			// panelWait
			// 
			this.panelWait.BackColor = System.Drawing.Color.White;
			this.panelWait.Controls.Add(this.label1);
			this.panelWait.Location = new System.Drawing.Point(52, 92);
			this.panelWait.Size = new System.Drawing.Size(140, 26);
			// 
			// label1
			// 
			this.label1.Font = new System.Drawing.Font("Verdana", 8.25F, System.Drawing.FontStyle.Bold | System.Drawing.FontStyle.Italic);
			this.label1.Location = new System.Drawing.Point(2, 6);
			this.label1.Size = new System.Drawing.Size(136, 14);
			this.label1.Text = "Please, wait ...";
			this.label1.TextAlign = System.Drawing.ContentAlignment.TopCenter;
			// 
			// btnPanelUp
			// 
			this.btnPanelUp.Down = false;
			this.btnPanelUp.Image = ((System.Drawing.Image)(resources.GetObject("btnPanelUp.Image")));
			this.btnPanelUp.Location = new System.Drawing.Point(0, 312);
			this.btnPanelUp.Size = new System.Drawing.Size(240, 8);
			this.btnPanelUp.Click += new System.EventHandler(this.btnPanelUp_Click);
			// 
			// panelLog
			// 
			this.panelLog.BackColor = System.Drawing.Color.White;
			this.panelLog.Controls.Add(this.lblPages);
			this.panelLog.Controls.Add(this.lbllog10);
			this.panelLog.Controls.Add(this.lbllog9);
			this.panelLog.Controls.Add(this.lbllog8);
			this.panelLog.Controls.Add(this.lbllog7);
			this.panelLog.Controls.Add(this.lbllog6);
			this.panelLog.Controls.Add(this.lbllog5);
			this.panelLog.Controls.Add(this.lbllog4);
			this.panelLog.Controls.Add(this.lbllog3);
			this.panelLog.Controls.Add(this.lbllog2);
			this.panelLog.Controls.Add(this.lbllog1);
			this.panelLog.Controls.Add(this.btnlog10);
			this.panelLog.Controls.Add(this.btnlog9);
			this.panelLog.Controls.Add(this.btnlog8);
			this.panelLog.Controls.Add(this.btnlog7);
			this.panelLog.Controls.Add(this.btnlog6);
			this.panelLog.Controls.Add(this.btnlog5);
			this.panelLog.Controls.Add(this.btnlog4);
			this.panelLog.Controls.Add(this.btnlog3);
			this.panelLog.Controls.Add(this.btnlog2);
			this.panelLog.Controls.Add(this.btnlog1);
			this.panelLog.Controls.Add(this.log_details);
			this.panelLog.Controls.Add(this.bitmapButton2);
			this.panelLog.Controls.Add(this.bitmapButton1);
			this.panelLog.Controls.Add(this.pictureBox2);
			this.panelLog.Location = new System.Drawing.Point(2, 2);
			this.panelLog.Size = new System.Drawing.Size(236, 236);
			this.panelLog.Visible = false;
			// 
			// lblPages
			// 
			this.lblPages.Font = new System.Drawing.Font("Verdana", 6.75F, System.Drawing.FontStyle.Regular);
			this.lblPages.Location = new System.Drawing.Point(148, 218);
			this.lblPages.Size = new System.Drawing.Size(42, 12);
			this.lblPages.Text = "1/24";
			this.lblPages.TextAlign = System.Drawing.ContentAlignment.TopCenter;
			// 
			// lbllog10
			// 
			this.lbllog10.Font = new System.Drawing.Font("Verdana", 6F, System.Drawing.FontStyle.Regular);
			this.lbllog10.ForeColor = System.Drawing.Color.Black;
			this.lbllog10.Location = new System.Drawing.Point(20, 119);
			this.lbllog10.Selected = false;
			this.lbllog10.Size = new System.Drawing.Size(214, 11);
			this.lbllog10.Text = "List of ofline messages ended.";
			this.lbllog10.Click += new System.EventHandler(this.lbllog8_Click);
			// 
			// lbllog9
			// 
			this.lbllog9.Font = new System.Drawing.Font("Verdana", 6F, System.Drawing.FontStyle.Regular);
			this.lbllog9.ForeColor = System.Drawing.Color.Black;
			this.lbllog9.Location = new System.Drawing.Point(20, 106);
			this.lbllog9.Selected = false;
			this.lbllog9.Size = new System.Drawing.Size(214, 11);
			this.lbllog9.Text = "List of ofline messages ended.";
			this.lbllog9.Click += new System.EventHandler(this.lbllog8_Click);
			// 
			// lbllog8
			// 
			this.lbllog8.Font = new System.Drawing.Font("Verdana", 6F, System.Drawing.FontStyle.Regular);
			this.lbllog8.ForeColor = System.Drawing.Color.Black;
			this.lbllog8.Location = new System.Drawing.Point(20, 93);
			this.lbllog8.Selected = false;
			this.lbllog8.Size = new System.Drawing.Size(214, 11);
			this.lbllog8.Text = "List of ofline messages ended.";
			this.lbllog8.Click += new System.EventHandler(this.lbllog8_Click);
			// 
			// lbllog7
			// 
			this.lbllog7.Font = new System.Drawing.Font("Verdana", 6F, System.Drawing.FontStyle.Regular);
			this.lbllog7.ForeColor = System.Drawing.Color.Black;
			this.lbllog7.Location = new System.Drawing.Point(20, 80);
			this.lbllog7.Selected = false;
			this.lbllog7.Size = new System.Drawing.Size(214, 11);
			this.lbllog7.Text = "List of ofline messages ended.";
			this.lbllog7.Click += new System.EventHandler(this.lbllog8_Click);
			// 
			// lbllog6
			// 
			this.lbllog6.Font = new System.Drawing.Font("Verdana", 6F, System.Drawing.FontStyle.Regular);
			this.lbllog6.ForeColor = System.Drawing.Color.Black;
			this.lbllog6.Location = new System.Drawing.Point(20, 67);
			this.lbllog6.Selected = false;
			this.lbllog6.Size = new System.Drawing.Size(214, 11);
			this.lbllog6.Text = "List of ofline messages ended.";
			this.lbllog6.Click += new System.EventHandler(this.lbllog8_Click);
			// 
			// lbllog5
			// 
			this.lbllog5.Font = new System.Drawing.Font("Verdana", 6F, System.Drawing.FontStyle.Regular);
			this.lbllog5.ForeColor = System.Drawing.Color.Black;
			this.lbllog5.Location = new System.Drawing.Point(20, 54);
			this.lbllog5.Selected = false;
			this.lbllog5.Size = new System.Drawing.Size(214, 11);
			this.lbllog5.Text = "List of ofline messages ended.";
			this.lbllog5.Click += new System.EventHandler(this.lbllog8_Click);
			// 
			// lbllog4
			// 
			this.lbllog4.Font = new System.Drawing.Font("Verdana", 6F, System.Drawing.FontStyle.Regular);
			this.lbllog4.ForeColor = System.Drawing.Color.Black;
			this.lbllog4.Location = new System.Drawing.Point(20, 41);
			this.lbllog4.Selected = false;
			this.lbllog4.Size = new System.Drawing.Size(214, 11);
			this.lbllog4.Text = "List of ofline messages ended.";
			this.lbllog4.Click += new System.EventHandler(this.lbllog8_Click);
			// 
			// lbllog3
			// 
			this.lbllog3.Font = new System.Drawing.Font("Verdana", 6F, System.Drawing.FontStyle.Regular);
			this.lbllog3.ForeColor = System.Drawing.Color.Black;
			this.lbllog3.Location = new System.Drawing.Point(20, 28);
			this.lbllog3.Selected = false;
			this.lbllog3.Size = new System.Drawing.Size(214, 11);
			this.lbllog3.Text = "List of ofline messages ended.";
			this.lbllog3.Click += new System.EventHandler(this.lbllog8_Click);
			// 
			// lbllog2
			// 
			this.lbllog2.Font = new System.Drawing.Font("Verdana", 6F, System.Drawing.FontStyle.Regular);
			this.lbllog2.ForeColor = System.Drawing.Color.Black;
			this.lbllog2.Location = new System.Drawing.Point(20, 15);
			this.lbllog2.Selected = false;
			this.lbllog2.Size = new System.Drawing.Size(214, 11);
			this.lbllog2.Text = "List of ofline messages ended.";
			this.lbllog2.Click += new System.EventHandler(this.lbllog8_Click);
			// 
			// lbllog1
			// 
			this.lbllog1.Font = new System.Drawing.Font("Verdana", 6F, System.Drawing.FontStyle.Regular);
			this.lbllog1.ForeColor = System.Drawing.Color.Black;
			this.lbllog1.Location = new System.Drawing.Point(20, 2);
			this.lbllog1.Selected = false;
			this.lbllog1.Size = new System.Drawing.Size(214, 11);
			this.lbllog1.Text = "List of ofline messages ended.";
			this.lbllog1.Click += new System.EventHandler(this.lbllog8_Click);
			// 
			// btnlog10
			// 
			this.btnlog10.Down = false;
			this.btnlog10.Location = new System.Drawing.Point(2, 119);
			this.btnlog10.Size = new System.Drawing.Size(15, 10);
			this.btnlog10.Text = "bitmapButton6";
			this.btnlog10.Click += new System.EventHandler(this.btnlog1_Click);
			// 
			// btnlog9
			// 
			this.btnlog9.Down = false;
			this.btnlog9.Location = new System.Drawing.Point(2, 106);
			this.btnlog9.Size = new System.Drawing.Size(15, 10);
			this.btnlog9.Text = "bitmapButton6";
			this.btnlog9.Click += new System.EventHandler(this.btnlog1_Click);
			// 
			// btnlog8
			// 
			this.btnlog8.Down = false;
			this.btnlog8.Location = new System.Drawing.Point(2, 93);
			this.btnlog8.Size = new System.Drawing.Size(15, 10);
			this.btnlog8.Text = "bitmapButton6";
			this.btnlog8.Click += new System.EventHandler(this.btnlog1_Click);
			// 
			// btnlog7
			// 
			this.btnlog7.Down = false;
			this.btnlog7.Location = new System.Drawing.Point(2, 80);
			this.btnlog7.Size = new System.Drawing.Size(15, 10);
			this.btnlog7.Text = "bitmapButton6";
			this.btnlog7.Click += new System.EventHandler(this.btnlog1_Click);
			// 
			// btnlog6
			// 
			this.btnlog6.Down = false;
			this.btnlog6.Location = new System.Drawing.Point(2, 67);
			this.btnlog6.Size = new System.Drawing.Size(15, 10);
			this.btnlog6.Text = "bitmapButton6";
			this.btnlog6.Click += new System.EventHandler(this.btnlog1_Click);
			// 
			// btnlog5
			// 
			this.btnlog5.Down = false;
			this.btnlog5.Location = new System.Drawing.Point(2, 54);
			this.btnlog5.Size = new System.Drawing.Size(15, 10);
			this.btnlog5.Text = "bitmapButton6";
			this.btnlog5.Click += new System.EventHandler(this.btnlog1_Click);
			// 
			// btnlog4
			// 
			this.btnlog4.Down = false;
			this.btnlog4.Location = new System.Drawing.Point(2, 41);
			this.btnlog4.Size = new System.Drawing.Size(15, 10);
			this.btnlog4.Text = "bitmapButton6";
			this.btnlog4.Click += new System.EventHandler(this.btnlog1_Click);
			// 
			// btnlog3
			// 
			this.btnlog3.Down = false;
			this.btnlog3.Location = new System.Drawing.Point(2, 28);
			this.btnlog3.Size = new System.Drawing.Size(15, 10);
			this.btnlog3.Text = "bitmapButton6";
			this.btnlog3.Click += new System.EventHandler(this.btnlog1_Click);
			// 
			// btnlog2
			// 
			this.btnlog2.Down = false;
			this.btnlog2.Location = new System.Drawing.Point(2, 15);
			this.btnlog2.Size = new System.Drawing.Size(15, 10);
			this.btnlog2.Text = "bitmapButton5";
			this.btnlog2.Click += new System.EventHandler(this.btnlog1_Click);
			// 
			// btnlog1
			// 
			this.btnlog1.Down = false;
			this.btnlog1.Location = new System.Drawing.Point(2, 2);
			this.btnlog1.Size = new System.Drawing.Size(15, 10);
			this.btnlog1.Text = "bitmapButton4";
			this.btnlog1.Click += new System.EventHandler(this.btnlog1_Click);
			// 
			// log_details
			// 
			this.log_details.AcceptsReturn = true;
			this.log_details.AcceptsTab = true;
			this.log_details.BackColor = System.Drawing.Color.White;
			this.log_details.Font = new System.Drawing.Font("Verdana", 7F, System.Drawing.FontStyle.Regular);
			this.log_details.Location = new System.Drawing.Point(4, 134);
			this.log_details.Multiline = true;
			this.log_details.ScrollBars = System.Windows.Forms.ScrollBars.Vertical;
			this.log_details.Size = new System.Drawing.Size(228, 78);
			this.log_details.Text = "";
			// 
			// bitmapButton2
			// 
			this.bitmapButton2.Down = false;
			this.bitmapButton2.Image = ((System.Drawing.Image)(resources.GetObject("bitmapButton2.Image")));
			this.bitmapButton2.Location = new System.Drawing.Point(110, 214);
			this.bitmapButton2.Size = new System.Drawing.Size(35, 17);
			this.bitmapButton2.Text = "bitmapButton2";
			this.bitmapButton2.Click += new System.EventHandler(this.bitmapButton2_Click);
			// 
			// bitmapButton1
			// 
			this.bitmapButton1.Down = false;
			this.bitmapButton1.Image = ((System.Drawing.Image)(resources.GetObject("bitmapButton1.Image")));
			this.bitmapButton1.Location = new System.Drawing.Point(194, 214);
			this.bitmapButton1.Size = new System.Drawing.Size(35, 17);
			this.bitmapButton1.Text = "bitmapButton1";
			this.bitmapButton1.Click += new System.EventHandler(this.bitmapButton1_Click);
			// 
			// pictureBox2
			// 
			this.pictureBox2.Image = ((System.Drawing.Image)(resources.GetObject("pictureBox2.Image")));
			this.pictureBox2.Size = new System.Drawing.Size(236, 236);
			// 
			// minermenu
			// 
			this.minermenu.MenuItems.Add(this.mu_laymine);
			this.minermenu.MenuItems.Add(this.mu_shoot);
			// 
			// mu_laymine
			// 
			this.mu_laymine.Checked = true;
			this.mu_laymine.Text = "Set trap";
			this.mu_laymine.Click += new System.EventHandler(this.mu_laymine_Click);
			// 
			// mu_shoot
			// 
			this.mu_shoot.Text = "Shoot";
			this.mu_shoot.Click += new System.EventHandler(this.mu_shoot_Click);
			// 
			// menuItem16
			// 
			this.menuItem16.Text = "-";
			// 
			// menuItem17
			// 
			this.menuItem17.Text = "-";
			// 
			// drawFrm
			// 
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None;
			this.BackColor = System.Drawing.Color.Black;
			this.ClientSize = new System.Drawing.Size(240, 320);
			this.Controls.Add(this.panelLog);
			this.Controls.Add(this.panelWait);
			this.Controls.Add(this.panelBottom);
			this.Controls.Add(this.btnPanelUp);
			this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Text = "FenleVan";
			this.WindowState = System.Windows.Forms.FormWindowState.Maximized;
			this.KeyDown += new System.Windows.Forms.KeyEventHandler(this.drawFrm_KeyDown);
			this.MouseDown += new System.Windows.Forms.MouseEventHandler(this.drawFrm_MouseDown);
			this.Load += new System.EventHandler(this.drawFrm_Load);
			this.Paint += new System.Windows.Forms.PaintEventHandler(this.drawFrm_Paint);
			this.MouseMove += new System.Windows.Forms.MouseEventHandler(this.drawFrm_MouseMove);

		}
		#endregion

		private void menuItem1_Click(object sender, System.EventArgs e)
		{
			// Exit menu item; it posts ExitParty to SH and does nothing else here.
			SH.Post( SH.State.ExitParty );
		}

		private void btnOptions_Click(object sender, System.EventArgs e)
		{
			// Opens the main context menu at the Options button's top-left corner.
			menu.Show(btnOptions,new Point(0,0));
		}

		/// <summary>
		/// Renders one frame. When SH.Map is null the window is only filled black. Otherwise it
		/// walks the visible grid column by column, drawing each cell into OffScreen. It then
		/// overlays the selected unit's ranges and path, refreshes menu enable states and the
		/// bottom panel, draws text through ShGui.TextHolder, and blits the buffer. It reads
		/// SH.SEL_X/SEL_Y and updates prev_unit, so it has to run after any change to the
		/// selection.
		/// </summary>
		public void Draw()
		{
			Graphics G0 = this.CreateGraphics();

			TransmitTypes.Unit   u  = null;
			TransmitTypes.Castle c = null;

			// Set per cell from SH.GA; it is only used in the empty-cell branch to draw the ground
			// artefact box.
			bool art = false;

			if (SH.Map != null)
			{
				// Ten rows of 24 pixels fill the 240 pixels above panelBottom. With the panel
				// hidden, 13 rows fill 312 pixels, which stops at the 8-pixel btnPanelUp strip at
				// y=312.
				int height				= (panelBottom.Visible == true)?10:13;
				int cur_x				= 0;
				int cur_y				= 0;
				// s is the 24x24 source rectangle into the sprite strips and t the 5x5 source
				// rectangle into the TerrainTypes icon strip. Only their X is changed per draw.
				Rectangle s				= new Rectangle( 0, 0, 24, 24 );
				Rectangle t				= new Rectangle( 0, 0, 5, 5);
				TransmitTypes.Unit   u_	= null;
				TransmitTypes.Castle c_	= null;

				// The cell drawn at the window's top-left is (SH.LT.X, SH.LT.Y); ten columns give
				// the 240-pixel width.
				for (ushort x=(ushort)SH.LT.X;x<SH.LT.X+10;x++)
				{
					cur_y = 0;
					for (ushort y=(ushort)SH.LT.Y;y<SH.LT.Y+height;y++)
					{
                        // For each cell a unit takes priority over a castle, and a castle takes
                        // priority over bare terrain. Only one of the three branches below runs.
                        u_ = SH.Units[x, y];
                        c_ = SH.Castles[x, y];
						art = SH.GA[x,y];

						if (u_ != null)
						{	
							// Unit sprites are drawn from column 0 of their strip.
							s.X=0;
						
							if (SH.Fog[x,y]>0)
							{
								// Under visible fog the unit gets its terrain icon, its sentry
								// icon and its mercenary stripe. Under shadow only the shadow
								// sprite is drawn.
								G.DrawImage( Units[ (int)u_.type ], cur_x, cur_y, s, GraphicsUnit.Pixel );

								//Draw terrain
                                if (u_.build_time_remains > 0)
                                {
                                    // A unit still being built shows icon 0 instead of its
                                    // terrain.
                                    t.X = 0;
                                    G.DrawImage(TerrainTypes, cur_x + 1, cur_y + 18, t, GraphicsUnit.Pixel);
                                }
								else
								{								
									// Terrain picks a 5-pixel column in TerrainTypes. For example,
									// Hills gives X=20, and castles and forts share X=35. Any
									// other value falls back to column 0.
									switch (u_.terrain)
									{
										case Terrain.Water:
											t.X=5;
											break;
										case Terrain.Forest:
											t.X=10;
											break;
										case Terrain.Rough:
											t.X=15;
											break;
										case Terrain.Hills:
											t.X=20;
											break;
										case Terrain.Mountains:
											t.X=25;
											break;
										case Terrain.Plains:
											t.X=30;
											break;
										case Terrain.Castle:
										case Terrain.Fort:
											t.X=35;
											break;
										default:
											t.X=0;
											break;
									}
									G.DrawImage(TerrainTypes,cur_x+1,cur_y+18,t,GraphicsUnit.Pixel);
								}

								// sentry is checked first, so a unit with both flags set shows
								// only the sentry icon (45), not the csentry icon (40).
								if (u_.sentry)
								{
									t.X = 45;
									G.DrawImage(TerrainTypes,cur_x+16,cur_y+18,t,GraphicsUnit.Pixel);
								}
								else if (u_.csentry)
								{
									t.X = 40;
									G.DrawImage(TerrainTypes,cur_x+16,cur_y+18,t,GraphicsUnit.Pixel);
								}
																
								// The diagonal line goes from the cell's bottom-left to its
								// top-right.
								if (u_.mercenary)
								{
									G.DrawLine(new Pen(System.Drawing.Color.BlueViolet),cur_x,cur_y+24,cur_x+24,cur_y);
								}
							}
							else
								G.DrawImage(ShadowUnits[(int)u_.type],cur_x,cur_y,s,GraphicsUnit.Pixel);

							// Health bar height is hp_real/hp_full scaled to 23 pixels. For
							// example, hp_full=50 and hp_real=25 gives 25/5=5, then 5*2.3=11.5, so
							// an 11-pixel bar whose top is at cur_y+11. With hp_full of 0 the
							// division does not produce a finite height.
							double hp = u_.hp_full/10d;
							hp = (double)u_.hp_real/hp;
							hp*=(23d/10d);
							G.DrawRectangle((u_.moving)?new Pen(System.Drawing.Color.BlueViolet):pen_dark_green,cur_x+21,(int)(cur_y+23-hp),1,(int)hp);			
							
							// The frame colour comes from the first matching case: under
							// construction (black), ally (white), neutral (yellow), owned by
							// SH.UID (green), owner 0 (red), war (black), anything else
							// (blue-violet). Turn counts are printed only for allies and own
							// units; a build countdown is printed only on own units.
							if (u_.build_time_remains>0)
							{
								if (u_.id_tbl_player == SH.UID)
									G.DrawString(u_.build_time_remains.ToString(),font,new SolidBrush(System.Drawing.Color.Black),cur_x+1,cur_y);
								G.DrawRectangle(pen_black,cur_x,cur_y,23,23);	
							}
							else if (u_.relation == Relation.Ally)
							{
								G.DrawString(u_.turns_real.ToString(),font,new SolidBrush(System.Drawing.Color.Black),cur_x+1,cur_y);
								G.DrawRectangle(new Pen(System.Drawing.Color.White),cur_x,cur_y,23,23);	
							}
							else if (u_.relation == Relation.Neutral)
							{
								G.DrawRectangle(new Pen(System.Drawing.Color.Yellow),cur_x,cur_y,23,23);
							}
							else if (u_.id_tbl_player == SH.UID)
							{
								G.DrawString(u_.turns_real.ToString(),font,new SolidBrush(System.Drawing.Color.Black),cur_x+1,cur_y);
								G.DrawRectangle(pen_green,cur_x,cur_y,23,23);							
							}
							else if (u_.id_tbl_player == 0)
							{
								G.DrawRectangle(pen_red,cur_x,cur_y,23,23);
							}
							else if (u_.relation == Relation.War)
							{
								G.DrawRectangle(pen_black,cur_x,cur_y,23,23);
							}
							else
							{
								G.DrawRectangle(new Pen(System.Drawing.Color.BlueViolet),cur_x,cur_y,23,23);
							}

							// A castle of type 10 under a unit gets its level at the top-right. A
							// siege counter (icon 50) takes precedence over an upgrade counter
							// (icon 0).
							if (c_!=null && c_.type == 10)
							{
								G.DrawString(c_.level.ToString(),font,new SolidBrush(System.Drawing.Color.Black),cur_x+18,cur_y);

								if (c_.h_siege > 0)
								{
									t.X=50;
									G.DrawImage(TerrainTypes,cur_x+6,cur_y+18,t,GraphicsUnit.Pixel);
									G.FillRectangle(new SolidBrush(Color.White),cur_x+11,cur_y+18,14,6);
									G.DrawString(c_.h_siege.ToString(),font,new SolidBrush(System.Drawing.Color.Black),cur_x+11,cur_y+16);
								}
								else if (c_.h_upgrade>0)
								{
									t.X=0;
									G.DrawImage(TerrainTypes,cur_x+6,cur_y+18,t,GraphicsUnit.Pixel);
									G.FillRectangle(new SolidBrush(Color.White),cur_x+11,cur_y+18,14,6);
									G.DrawString(c_.h_upgrade.ToString(),font,new SolidBrush(System.Drawing.Color.Black),cur_x+11,cur_y+16);
								}
							}
						}
						else if (c_ != null)
						{
							// Types below 10 are drawn from the castle strips; higher types go to
							// the fort branch below.
							if(c_.type<10)
							{
								// Castle columns are grouped by level in blocks of nine types. For
								// example, type 3 at level 2 gives ((3-1)+(2-1)*9)*24 = 264.
								s.X = ((c_.type-1)+((c_.level-1)*9))*24;
								if (SH.Fog[x,y]>0)
								{
									G.DrawImage(Castles,cur_x,cur_y,s,GraphicsUnit.Pixel);
								}
								else
								{
									G.DrawImage(ShadowCastles,cur_x,cur_y,s,GraphicsUnit.Pixel);
								}

								// Only type 5 carries an owner flag, scaled from 30x30 down to
								// 22x22 inside the cell.
								if (c_.type==5)
								{
									// A player's own flag image wins when it has data. Otherwise
									// the Flags strip column is 30 for SH.UID, 0 for owner 0 and
									// 60 for anyone else, the same rule DrawFlag uses.
									TransmitTypes.PlayerInfo pinfo = SH.Players[c_.id_tbl_players];
									if (pinfo != null && pinfo.flag_length > 0)
									{
                                        G.DrawImage(pinfo.Flag, new Rectangle(cur_x + 1, cur_y + 1, 22, 22), 0, 0, 30, 30, GraphicsUnit.Pixel, pinfo.ia);
									}
									else if (c_.id_tbl_players == SH.UID)
									{
                                        G.DrawImage(Flags, new Rectangle(cur_x + 1, cur_y + 1, 22, 22), 30, 0, 30, 30, GraphicsUnit.Pixel, fla);
									}
									else if (c_.id_tbl_players == 0)
									{
                                        G.DrawImage(Flags, new Rectangle(cur_x + 1, cur_y + 1, 22, 22), 0, 0, 30, 30, GraphicsUnit.Pixel, fla);
									}
									else
									{  
                                        G.DrawImage(Flags, new Rectangle(cur_x + 1, cur_y + 1, 22, 22), 60, 0, 30, 30, GraphicsUnit.Pixel, fla);
									}

									if (c_.h_siege > 0)
									{
										t.X=50;
										G.DrawImage(TerrainTypes,cur_x+1,cur_y+18,t,GraphicsUnit.Pixel);
										G.FillRectangle(new SolidBrush(Color.White),cur_x+6,cur_y+18,14,6);
										G.DrawString(c_.h_siege.ToString(),font,new SolidBrush(System.Drawing.Color.Black),cur_x+11,cur_y+16);
									}
									else if (c_.h_upgrade>0)
									{
										t.X=0;
										G.DrawImage(TerrainTypes,cur_x+1,cur_y+18,t,GraphicsUnit.Pixel);
										G.FillRectangle(new SolidBrush(Color.White),cur_x+5,cur_y+18,14,6);
										G.DrawString(c_.h_upgrade.ToString(),font,new SolidBrush(System.Drawing.Color.Black),cur_x+6,cur_y+16);
									}
								}
							}
							else
							{
								// Forts are drawn over the terrain tile of their cell, with the
								// fort sprite column chosen by level ((level-1)*24) and the colour
								// key removing its background.
								s.X = SH.Map[x,y]*24;
								if (SH.Fog[x,y]>0)
								{
									G.DrawImage(Map,cur_x,cur_y,s,GraphicsUnit.Pixel);
									
									s.X = (c_.level-1)*24;
                                    G.DrawImage(Forts, new Rectangle(cur_x, cur_y, 24, 24), s.X, s.Y, s.Width, s.Height, GraphicsUnit.Pixel, fia);
								}
								else
								{
									G.DrawImage(ShadowMap,cur_x,cur_y,s,GraphicsUnit.Pixel);
									s.X = (c_.level-1)*24;
                                    G.DrawImage(ShadowForts, new Rectangle(cur_x, cur_y, 24, 24), s.X, s.Y, s.Width, s.Height, GraphicsUnit.Pixel, fias);
								}

								if (c_.h_siege > 0)
								{
									t.X=50;
									G.DrawImage(TerrainTypes,cur_x+6,cur_y+18,t,GraphicsUnit.Pixel);
									G.FillRectangle(new SolidBrush(Color.White),cur_x+11,cur_y+18,14,6);
									G.DrawString(c_.h_siege.ToString(),font,new SolidBrush(System.Drawing.Color.Black),cur_x+11,cur_y+16);
								}
								else if (c_.h_upgrade>0)
								{
									t.X=0;
									G.DrawImage(TerrainTypes,cur_x+6,cur_y+18,t,GraphicsUnit.Pixel);
									G.FillRectangle(new SolidBrush(Color.White),cur_x+11,cur_y+18,14,6);
									G.DrawString(c_.h_upgrade.ToString(),font,new SolidBrush(System.Drawing.Color.Black),cur_x+11,cur_y+16);
								}
							}
						}
						else
						{
							// A cell with neither a unit nor a castle shows plain terrain, plus
							// the artefact box when art is set.
							s.X = SH.Map[x,y]*24;
							if (SH.Fog[x,y]>0)
							{
								G.DrawImage(Map,cur_x,cur_y,s,GraphicsUnit.Pixel);
							}
							else
							{
								G.DrawImage(ShadowMap,cur_x,cur_y,s,GraphicsUnit.Pixel);
							}
							if (art)
							{
                                G.DrawImage(Art, new Rectangle(cur_x, cur_y, 24, 24), 0, 0, 24, 24, GraphicsUnit.Pixel, fia_art);
							}
						}

						// Only the selected cell collects u and c. A castle cell with no unit
						// still leaves u at null here.
						if (SH.SEL_X == x && SH.SEL_Y == y)
						{
							bool selected = true;
							if (u_ != null)
							{
							    u = u_;
							}
							if (c_ != null)
							{
								c=c_;
							}
							if (u != null)
							{
								if (u.id_tbl_player==SH.UID)
								{
									// When an own unit's path is Ready or ReadyToGo, the selection
									// is framed blue-violet instead of yellow.
									if (SH.Units.PathStatus == Shared.CUnits.EPathStatus.Ready || SH.Units.PathStatus == Shared.CUnits.EPathStatus.ReadyToGo)
									{
										G.DrawRectangle(new Pen(System.Drawing.Color.BlueViolet),cur_x,cur_y,23,23);
										selected = false;
									}
								}
							}

							if (selected)
								G.DrawRectangle(pen_yellow,cur_x,cur_y,23,23);
						}
						cur_y+=24;
					}
					cur_x+=24;
				}

                // If the selected cell was outside the drawn window the loop never set u, so it is
                // read directly. This keeps the panel and range overlays tied to the selection
                // while the map is scrolled away.
                if (u == null)
                {
                    u = SH.Units[SH.SEL_X, SH.SEL_Y];
                }
				
				if (u != null)
				{
                    // Pixel origin of the selected cell relative to the viewport, plus one pixel.
                    int x = (SH.SEL_X - SH.LT.X) * 24 + 1, y = (SH.SEL_Y - SH.LT.Y) * 24 + 1;
					// Changing the selected unit resets the artefact holder. A change of unit type
					// also releases the ability button, so an armed ability never carries over to
					// another kind of unit.
					if (prev_unit != u)
					{
						ArtsHolder.Reset();
					}
					if (prev_unit!=null && u!= null && prev_unit.type != u.type)
					{
						btnAbility.Down=false;
					}
					// The ability button is enabled only for ranged units and saboteurs owned by
					// SH.UID. A ranged unit also gets a red frame spec1 cells out in every
					// direction.
					if (u.ranged ||
						u.type == Unit.Type.UNIT_SABOTEUR)
					{
						if (u.ranged)
						{
							G.DrawRectangle(pen_red,x-u.spec1*24,y-u.spec1*24,23+u.spec1*2*24,23+u.spec1*2*24);
						}
						if (u.id_tbl_player==SH.UID)
						{
							if (u.type == Unit.Type.UNIT_SAPPER && prev_unit != u)
								btnAbility.Enabled = false;
							btnAbility.Enabled=true;
						}
					}
					else
					{
						btnAbility.Enabled=false;
					}
					// Range-of-view frame. For example, rov=2 gives a frame of 23+2*2*24 = 119
					// pixels, covering five cells centred on the unit.
					G.DrawRectangle(new Pen(Color.BlueViolet),x-u.rov*24-1,y-u.rov*24-1,23+u.rov*2*24,23+u.rov*2*24);


					// These menu items are enabled for an own unit. For any other unit they keep
					// whatever state an earlier Draw left; they are disabled only when no unit is
					// selected.
					if (u.id_tbl_player==SH.UID)
					{
						menuItem5.Enabled = true;
						mu_ut_disband.Enabled = true;
						mu_ut_powerup.Enabled = true;
					}
                    object[] path = null;
                    if (u.path != null)
                    {
                        // The path is copied to an array before drawing, and each element is cast
                        // to Point.
                        path = u.path.ToArray();
                    }
                    if (path != null && path.Length > 0)
				    {
					    int i=0;
					    Point point = new Point(0,0);
					    // Each step gets a 6-pixel dot centred in its cell (offset 9 of 24), and
					    // the last step gets a 12-pixel ring (offset 6). Blue-violet means the
					    // unit is moving; white means it is not.
					    for (i=0;i<path.Length;i++)
					    {
						    point = (Point)path[i];
						    G.FillEllipse((u.moving)?new SolidBrush(Color.BlueViolet):new SolidBrush(Color.White),(point.X-SH.LT.X)*24+9,(point.Y-SH.LT.Y)*24+9,6,6);
					    }
					    G.DrawEllipse((u.moving)?new Pen(Color.BlueViolet):new Pen(Color.White),(point.X-SH.LT.X)*24+6,(point.Y-SH.LT.Y)*24+6,12,12);
				    }
				}
				else
				{
					btnAbility.Enabled=false;
					menuItem5.Enabled = false;
					mu_ut_disband.Enabled = false;
					mu_ut_powerup.Enabled = false;
				}

				// The buildings menu needs a selected castle with no upgrade and no siege running.
				if (c!=null && c.h_upgrade == 0 && c.h_siege == 0)
				{
					mu_buildings.Enabled = true;
				}
				else
				{
					mu_buildings.Enabled = false;
				}
				prev_unit = u;
				// DrawUnitPanel and TextHolder draw after the grid, so their output is not covered
				// by the frame about to be copied.
				DrawUnitPanel(u,c);
				ShGui.TextHolder.Draw();
				G0.DrawImage( this.OffScreen, 0, 0 );
			}
			else
			{
				G0.FillRectangle(new SolidBrush(Color.Black),0,0,240,320);
			}
		}

		/// <summary>
		/// Repaints the 30x30 flag box for owner u, or hides nothing, filling it black first so a
		/// flag with transparent areas does not show the previous one. The flag choice rule matches
		/// the one for type-5 castles in Draw.
		/// </summary>
		private void DrawFlag(uint u,byte t)
		{
			TransmitTypes.PlayerInfo pi = SH.Players.CheckPlayerInfo(u,t);
			pctFlag.Visible = true;
			Graphics g			= Graphics.FromImage(pctFlag.Image);
			g.FillRectangle(Brushes.Black,0,0,30,30);
			if (pi !=null && pi.flag_length>0)
			{
				g.DrawImage(pi.Flag,new Rectangle(0,0,30,30),0,0,30,30,GraphicsUnit.Pixel,pi.ia);
			}
			else if (u == SH.UID)
			{
				g.DrawImage(Flags,new Rectangle(0,0,30,30),30,0,30,30,GraphicsUnit.Pixel,fla);
			}
			else if (u == 0)
			{
				g.DrawImage(Flags,new Rectangle(0,0,30,30),0,0,30,30,GraphicsUnit.Pixel,fla);
			}
			else
			{
				g.DrawImage(Flags,new Rectangle(0,0,30,30),60,0,30,30,GraphicsUnit.Pixel,fla);
			}
			pctFlag.Invalidate();
		}

		/// <summary>
		/// Fills the bottom panel from the selected unit, or else from the selected castle or
		/// terrain. It runs once per frame from Draw, and the labels are shown or hidden only when
		/// their state actually changes.
		/// </summary>
		private void DrawUnitPanel(TransmitTypes.Unit u,TransmitTypes.Castle castle)
		{
			Graphics g = Graphics.FromImage(healthBox.Image);
			// The previous health line is cleared by drawing black across the full 26 pixels
			// before the new length is drawn.
			g.DrawLine(pen_black,0,0,26,0);
			if (u!=null)
			{
				if (lblAttack.Visible == false)
				{
					lblAttack.Visible = true;
					lblDefence.Visible = true;
					lblTurns.Visible = true;
					lblView.Visible = true;
					lblPeople.Visible = true;
					lblExp.Visible = true;
				}
				// Each stat label pairs two values with a slash. Attack and view show 0 as their
				// second value for non-ranged units.
				lblAttack.Text	= u.attack.ToString()+"/"+((u.ranged)?u.spec2:(byte)0);
				lblDefence.Text	= u.defence.ToString()+"/"+u.vs_missile;
                // For units with enemy equal to 1 the turns label is left blank.
                if (u.enemy == 1)
                {
                    lblTurns.Text = "";
                }
                else
                {
                    lblTurns.Text = u.turns_real.ToString() + "/" + u.turns_full.ToString();
                }
				lblView.Text	= u.rov.ToString()+"/"+((u.ranged)?u.spec1:(byte)0);
				lblPeople.Text	= u.hp_real.ToString()+"/"+u.hp_full.ToString();
				lblExp.Text		= u.kills.ToString();
				lblDesc.Text	= u.owner+"'s unit, ["+SH.SEL_X+","+SH.SEL_Y+"], "+SH.Gold+"$";

				pctUnit.Visible=true;
				pctUnit.Image=Units[(int)u.type];

				// The panel bar uses the same ratio as the map bar, scaled to 26 pixels. For
				// example, 30 of 40 gives 30/4=7.5, then 7.5*2.6=19.5, so the line is drawn to
				// x=19.
				double hp = 10;
				hp= u.hp_full/10d;
				hp= (double)u.hp_real/hp;
				hp*=(26d/10d);
				g.DrawLine(pen_green,0,0,(int)hp,0);
				DrawFlag(u.id_tbl_player,u.timestamp);

				// Artefact buttons are rebuilt on every draw from the current unit.
				ArtsHolder.Collect(u);
				ArtsHolder.SetButtons();
			}
			else
			{
				if (lblAttack.Visible == true)
				{
					lblAttack.Visible = false;
					lblDefence.Visible = false;
					lblTurns.Visible = false;
					lblView.Visible = false;
					lblPeople.Visible = false;
					lblExp.Visible = false;
				}
				pctUnit.Image = null;
				pctUnit.Visible=false;
				if (castle!=null)
				{
					// A castle description uses the terrain name of the selected cell and shows
					// the castle owner's flag with 0 as the second argument.
					lblDesc.Text = castle.owner+"'s "+SH.GetTerrainString(SH.GetTerrain(SH.SEL_X,SH.SEL_Y))+", ["+SH.SEL_X+","+SH.SEL_Y+"], "+SH.Gold+"$";
					DrawFlag(castle.id_tbl_players,0);
				}
				else
				{
					lblDesc.Text = SH.GetTerrainString(SH.GetTerrain(SH.SEL_X,SH.SEL_Y))+", ["+SH.SEL_X+","+SH.SEL_Y+"], "+SH.Gold+"$";
					pctFlag.Visible = false;
				}
				ArtsHolder.DisableButtons();
			}
			healthBox.Invalidate();
		}

        /// <summary>
        /// Left empty so WinForms does not clear the form before Paint; the only pixels painted are
        /// those Draw copies or fills.
        /// </summary>
        protected override void OnPaintBackground(PaintEventArgs e)
        {
        }

		private void drawFrm_Paint(object sender, System.Windows.Forms.PaintEventArgs e)
		{
			// Every paint request recomposes the full frame instead of reusing the last buffer.
			Draw();
		}

		private void drawFrm_KeyDown(object sender, System.Windows.Forms.KeyEventArgs e)
		{
			// Arrow keys move the viewport three cells; Scroll clamps it, then the frame is
			// redrawn at once.
			switch (e.KeyData)
			{
				case Keys.Down:
					Scroll(0,3);
					Draw();
					break;
				case Keys.Up:
					Scroll(0,-3);
					Draw();
					break;
				case Keys.Left:
					Scroll(-3,0);
					Draw();
					break;
				case Keys.Right:
					Scroll(3,0);
					Draw();
					break;
			}
		}

		/// <summary>
		/// A click either fires an armed ability, uses an armed artefact, or moves the selection.
		/// The first two return without changing SH.SEL_X/SEL_Y. The cell is the click position
		/// divided by 24 plus the viewport origin; for example, e.X=100 gives column SH.LT.X+4.
		/// </summary>
		private void drawFrm_MouseDown(object sender, System.Windows.Forms.MouseEventArgs e)
		{
			TransmitTypes.Unit u_		= null;
			TransmitTypes.Unit target	= null;
			ushort new_sel_x			= (ushort)(SH.LT.X + e.X/24);
			ushort new_sel_y			= (ushort)(SH.LT.Y + e.Y/24);
			mouse_x					= e.X;
			mouse_y					= e.Y;

			if (btnAbility.Down)
			{
				target = SH.Units[new_sel_x,new_sel_y];
				// Clicking one of your own units while an ability is armed skips the ability and
				// falls through to a normal selection change.
				if (target == null || target.id_tbl_player != SH.UID)
				{
					u_ = SH.Units[SH.SEL_X, SH.SEL_Y];
					if (u_ != null && u_.turns_real > 0)
					{
						// Sabotage needs a target with enemy above 0 and at least 3 turns. The
						// ability button is released whether or not the command was sent.
						if (u_.type == Unit.Type.UNIT_SABOTEUR && target != null && target.enemy > 0)
						{
							if (u_.turns_real >= 3)
							{
								CTCPCmd cmd = new CTCPCmd( TCP_CMD.CMD_SABOTAGE );
								cmd.SetPW( 1, 1, SH.SEL_X );
								cmd.SetPW( 1, 2, SH.SEL_Y );
								cmd.SetPW( 2, 1, new_sel_x );
								cmd.SetPW( 2, 2, new_sel_y );
								SH.tcp.Send( cmd );
								SH.PlaySound("money.wav");
								

							}
							else
							{
								SH.PlaySound("click_silent.wav");
							}
							btnAbility.Down = false;

						}
						else if (u_.type == Unit.Type.UNIT_SAPPER)
						{
							bool okay = true;

							CTCPCmd cmd;

							// A sapper either shoots or lays a mine, depending on which item of
							// minermenu is checked. A shot costs ShootCost for its type and a mine
							// costs 3 turns. Only a failed check releases the button, so after a
							// success it stays armed.
							if (mu_shoot.Checked)
							{
								cmd = new CTCPCmd( TCP_CMD.CMD_MISSILE_ATTACK );
								// Every command here is sent with the acting unit's cell in
								// parameter 1 and the target cell in parameter 2.
								if (Unit.ShootCost[(int)u_.type]>u_.turns_real)
								{
									okay = false;
								}
							}
							else
							{
								cmd = new CTCPCmd( TCP_CMD.CMD_LAY_MINE );
								if (u_.turns_real < 3)
								{
									okay = false;
								}
							}

							if (okay)
							{
								cmd.SetPW( 1, 1, SH.SEL_X );
								cmd.SetPW( 1, 2, SH.SEL_Y );
								cmd.SetPW( 2, 1, new_sel_x );
								cmd.SetPW( 2, 2, new_sel_y );
								SH.tcp.Send( cmd );
							}
							else
							{
								btnAbility.Down = false;
								SH.PlaySound("click_silent.wav");
							}
						}
						else if (u_.ranged && target != null && target.id_tbl_player != SH.UID)
						{
							if (Unit.ShootCost[(int)u_.type]<= u_.turns_real)
							{
								CTCPCmd cmd = new CTCPCmd( TCP_CMD.CMD_MISSILE_ATTACK );
								cmd.SetPW( 1, 1, SH.SEL_X );
								cmd.SetPW( 1, 2, SH.SEL_Y );
								cmd.SetPW( 2, 1, new_sel_x );
								cmd.SetPW( 2, 2, new_sel_y );
								SH.tcp.Send( cmd );
								switch(u_.type)
								{
									case Unit.Type.UNIT_CATAPULT:
										SH.PlaySound("catapult.wav");
										break;
									case Unit.Type.UNIT_ASSASIN:
									case Unit.Type.UNIT_SAPPER:
										SH.PlaySound("missile_small.wav");
										break;
									default:
										SH.PlaySound("missile.wav");
										break;
								}
							}
							else
							{
								SH.PlaySound("click_silent.wav");
								btnAbility.Down = false;
							}
						}
					}
					// After any ability attempt a Redraw state is posted instead of calling Draw
					// directly.
					SH.Post( SH.State.Redraw );
					return;
				}
			}
			else if (btnArtUse.Down)
			{
				ArtsHolder.UseArtefactOnTarget(new_sel_x,new_sel_y);
				SH.Post( SH.State.Redraw );
				return;
			}
			
			
			// The old selection becomes the start of the path search and the clicked cell its end,
			// so clicking twice on one cell asks for a path of zero length.
			ushort sel_x				= SH.SEL_X;
			ushort sel_y				= SH.SEL_Y;
			SH.SEL_X					= new_sel_x;
			SH.SEL_Y					= new_sel_y;

			SH.Units.FindPath( sel_x, sel_y, SH.SEL_X, SH.SEL_Y );

			Draw();
		}

		private void drawFrm_MouseMove(object sender, System.Windows.Forms.MouseEventArgs e)
		{
			// Drag distance is measured from the last recorded point, and whole cells are counted
			// by integer division. The remaining pixels add up because mouse_x/mouse_y only move
			// forward once a step is taken.
			int dx					= mouse_x-e.X;
			int dy					= mouse_y-e.Y;

			dx/=24;
			dy/=24;

			// Only left-button drags scroll. Moving the pointer right gives a negative dx, so the
			// view moves left and the map follows the pointer.
			if (dx!=0 || dy!=0)
			{
                if (e.Button == MouseButtons.Left)
                {
                    // Calling Scroll twice moves the view two cells per cell dragged. For example,
                    // a 50-pixel drag gives dx=2 and a 4-cell shift.
                    Scroll(dx, dy);
                    Scroll(dx, dy);
                    mouse_x = e.X;
                    mouse_y = e.Y;
                    Draw();
                }
			}
		}

		/// <summary>
		/// Shifts the viewport origin and clamps it inside the party map for a 10x13 cell window.
		/// For example, with size_x=30, LT.X=25 ends at 20. The vertical clamp always uses 13 rows,
		/// even when the panel is shown and Draw uses only 10.
		/// </summary>
		public void Scroll(int x, int y)
		{
			SH.LT.X+=x;
			SH.LT.Y+=y;

			if (SH.LT.X<0)
				SH.LT.X=0;
			if (SH.LT.Y<0)
				SH.LT.Y=0;
			if (SH.LT.X+10>=SH.Party.size_x)
				SH.LT.X=SH.Party.size_x-10;
			if (SH.LT.Y+13>=SH.Party.size_y)
				SH.LT.Y=SH.Party.size_y-13;
		}

		private void bitmapButton6_Click(object sender, System.EventArgs e)
		{
			// Hiding the panel makes Draw use 13 rows, and the full Invalidate repaints the area
			// the panel covered.
			panelBottom.Hide();
			btnHide.Invalidate();
			this.Invalidate();
		}

		private void btnPanelUp_Click(object sender, System.EventArgs e)
		{
			panelBottom.Show();
			this.Invalidate();
		}

		private void drawFrm_Load(object sender, System.EventArgs e)
		{
			this.WindowState = FormWindowState.Maximized;
		}

		/// <summary>
		/// Shows the wait panel, disables the panel buttons and blanks the unit readout. Nothing
		/// here turns them back on.
		/// </summary>
		public void DisableControls()
		{
			ShGui.pDrawFrm.panelWait.Visible			= true;
			ShGui.pDrawFrm.btnHide.Enabled				= false;
			ShGui.pDrawFrm.btnSLeft.Enabled				= false;
			ShGui.pDrawFrm.btnSentry.Enabled			= false;
			ShGui.pDrawFrm.btnMsg.Enabled				= false;
			ShGui.pDrawFrm.btnSRight.Enabled			= false;
			ShGui.pDrawFrm.btnAbility.Enabled			= false;
			ShGui.pDrawFrm.btnMiniMap.Enabled			= false;
			ShGui.pDrawFrm.btnOptions.Enabled			= false;
			

			if (lblAttack.Visible == true)
			{
				lblAttack.Visible				= false;
				lblDefence.Visible				= false;
				lblTurns.Visible				= false;
				lblView.Visible					= false;
				lblPeople.Visible				= false;
				lblExp.Visible					= false;
			}
			pctUnit.Image						= null;
			lblDesc.Text						= "";
		}

		public void EraseScreen()
		{
			// Paints straight to the window without touching OffScreen.
			Graphics G0 = this.CreateGraphics();
			G0.FillRectangle(new SolidBrush(Color.Black),0,0,240,320);
		}

		private void btnSLeft_Click(object sender, System.EventArgs e)
		{
			// Moving to the previous or next unit also releases an armed ability, so it cannot
			// fire from a different unit.
			SH.Units.Scroll(-1);
			btnAbility.Down = false;
		}

		private void btnSRight_Click(object sender, System.EventArgs e)
		{
			SH.Units.Scroll(1);
			btnAbility.Down = false;
		}

		/// <summary>
		/// Each click on an own unit steps through three states: neither flag, then csentry, then
		/// csentry plus sentry, then back to neither. Only the local unit object is changed here,
		/// followed by a Redraw post.
		/// </summary>
		private void btnSentry_Click(object sender, System.EventArgs e)
		{
			TransmitTypes.Unit u = SH.Units[SH.SEL_X,SH.SEL_Y];
			if (u!=null && u.id_tbl_player == SH.UID)
			{
				if (u.sentry)
				{
					u.sentry = false;
					u.csentry = false;
				}
				else if (!u.csentry)
				{
					u.csentry = true;
				}
				else
				{
					u.sentry = true;
				}
				SH.Post(SH.State.Redraw);
			}
		}

		/// <summary>
		/// The three scroll filter items act as radio buttons; each click checks one item, stores
		/// the matching filter on SH and saves settings.
		/// </summary>
		private void mu_3_Click(object sender, System.EventArgs e)
		{
			mu_1.Checked = false;
			mu_2.Checked = false;
			mu_3.Checked = true;
			SH.UnitsScrollParam = Shared.CUnits.EUnitsScrollParam.OnlyYourReadyUnits;
			SH.SaveSettings();
		}

		private void mu_2_Click(object sender, System.EventArgs e)
		{
			mu_1.Checked = false;
			mu_2.Checked = true;
			mu_3.Checked = false;
			SH.UnitsScrollParam = Shared.CUnits.EUnitsScrollParam.OnlyYourUnits;
			SH.SaveSettings();
		}

		private void mu_1_Click(object sender, System.EventArgs e)
		{
			mu_1.Checked = true;
			mu_2.Checked = false;
			mu_3.Checked = false;
			SH.UnitsScrollParam = Shared.CUnits.EUnitsScrollParam.AllUnits;
			SH.SaveSettings();
		}

		/// <summary>
		/// These info items each send a single parameterless request; any reply is handled
		/// elsewhere.
		/// </summary>
		private void menuItem3_Click(object sender, System.EventArgs e)
		{
		    SH.tcp.Send( new CTCPCmd( TCP_CMD.CMD_TICK_REQUEST ) );
		}

		private void menuItem6_Click(object sender, System.EventArgs e)
		{
			SH.tcp.Send(new CTCPCmd(TCP_CMD.CMD_VACATION));
		}

		private void menuItem5_Click(object sender, System.EventArgs e)
		{
			// The per-unit turn request is sent only for a unit owned by SH.UID, with the unit's
			// cell as parameter 1.
			TransmitTypes.Unit u = SH.Units[SH.SEL_X,SH.SEL_Y];
			if (u!=null && u.id_tbl_player == SH.UID)
			{
				CTCPCmd cmd = new CTCPCmd( TCP_CMD.CMD_UNIT_TICKS);
				cmd.SetPW( 1, 1, SH.SEL_X );
				cmd.SetPW( 1, 2, SH.SEL_Y );
				SH.tcp.Send( cmd );
			}
		}

		private void menuItem4_Click(object sender, System.EventArgs e)
		{
			SH.tcp.Send( new CTCPCmd( TCP_CMD.CMD_NEAREST_TICK_REQUEST ) );
		}

		private void btnMsg_Click(object sender, System.Windows.Forms.MouseEventArgs e)
		{
			// The log is refilled before every toggle, so it shows current content when opened.
			ShGui.FillLog();
			panelLog.Visible=!panelLog.Visible;
		}

		/// <summary>
		/// Marks row ShGui.PageItemIndex as selected, clears the selection on every other row, and
		/// copies the selected row's text into the detail box. An index outside 0-9 leaves the box
		/// empty.
		/// </summary>
		private void FillLogDetail()
		{
			log_details.Text="";

			for (int i=0;i<10;i++)
			{
				if (i!=ShGui.PageItemIndex)
				{
					if (log_lbls[i].Selected)
						log_lbls[i].Selected=false;

				}
				else
				{
					log_lbls[i].Selected=true;
					log_details.Text = log_lbls[i].Text;
				}
			}
		}

		/// <summary>
		/// Shared by all ten log labels; the row comes from the Tag set in the constructor.
		/// </summary>
		private void lbllog8_Click(object sender, System.EventArgs e)
		{
			SenseLabel slbl = (SenseLabel)sender;
			ShGui.PageItemIndex = (int)slbl.Tag;
			FillLogDetail();
		}

		/// <summary>
		/// Shared by all ten row buttons. An entry with x and y above 0 centres the map on it and
		/// closes the log. An entry with id above 0 opens msgForm for that id and hides this form.
		/// Empty rows only update the detail box.
		/// </summary>
		private void btnlog1_Click(object sender, System.EventArgs e)
		{
			BitmapButton btn	= (BitmapButton)sender;
			ShGui.PageItemIndex = btn.Tag;
			if (log_lines[ShGui.PageItemIndex] != null)
			{
				if (log_lines[ShGui.PageItemIndex].x > 0 && log_lines[ShGui.PageItemIndex].y > 0)
				{
					SH.CenterTo(log_lines[ShGui.PageItemIndex].x,log_lines[ShGui.PageItemIndex].y);
					btnMsg.Down=false;
					panelLog.Visible=false;
				}
				if (log_lines[ShGui.PageItemIndex].id>0)
				{
					msgForm frm = new msgForm(log_lines[ShGui.PageItemIndex].id);
					frm.Show();
					this.Hide();
				}
			}
			FillLogDetail();
		}

		private void bitmapButton1_Click(object sender, System.EventArgs e)
		{
			XmlNodeList m = SH.LogNode.ChildNodes;
			// Moves to the next page only when more entries exist beyond this page. For example,
			// 25 entries allow pages 0, 1 and 2, since 25>30 fails on page 2.
			if (m.Count>(ShGui.PageIndex+1)*10)
			{
				ShGui.PageIndex++;
				ShGui.FillLog();
			}
		}

		private void bitmapButton2_Click(object sender, System.EventArgs e)
		{
			if (ShGui.PageIndex>0)
			{
				ShGui.PageIndex--;
				ShGui.FillLog();
			}
		}

		private void menuItem8_Click(object sender, System.EventArgs e)
		{
		
		}

		/// <summary>
		/// Prepares the build form for the selected castle, centres the map on the castle centre,
		/// and asks for the castle's build data with the selected cell as parameter 1. Nothing is
		/// sent when no castle is selected.
		/// </summary>
		private void mu_buildings_Click(object sender, System.EventArgs e)
		{
			TransmitTypes.Castle castle=SH.Castles[SH.SEL_X,SH.SEL_Y];

			CTCPCmd cmd = new CTCPCmd(TCP_CMD.CMD_BUILD_REQUEST);
			if (castle!=null)
			{
				TransmitTypes.Unit u;
				ushort x = 0, y = 0;
				// Upgrading is offered only for your own castle below level 3 with no upgrade or
				// siege running.
				if (castle.level>=3 || castle.h_upgrade>0 || castle.h_siege>0 || castle.id_tbl_players != SH.UID)
				{
					ShGui.pBuildFrm.btnUpgrade.Enabled=false;
				}
				else
				{
					ShGui.pBuildFrm.btnUpgrade.Enabled=true;
				}
				SH.GetCastleCenter(castle.type,SH.SEL_X,SH.SEL_Y,ref x,ref y);
				SH.CenterTo(x,y);
				ShGui.pBuildFrm.X = x;
				ShGui.pBuildFrm.Y = y;
				ShGui.pBuildFrm.Gold = SH.Gold;
				ShGui.pBuildFrm.Type = castle.type;
				ShGui.pBuildFrm.textCastleName.Text = castle.name;
				ShGui.pBuildFrm.descUnit.Text = "";
				x = (ushort)(SH.SEL_X-1);
				y = (ushort)(SH.SEL_Y-1);
				// The nine build buttons cover the 3x3 cells around the selection in row order
				// (index j*3+i). A cell is disabled if a unit stands on it or it is water.
				for (int j=0;j<3;j++)
				{
					for (int i=0;i<3;i++)
					{
						ShGui.pBuildFrm.Buttons[j*3+i].x		= x;
						ShGui.pBuildFrm.Buttons[j*3+i].y		= y;
						ShGui.pBuildFrm.Buttons[j*3+i].Enabled	= false;
						ShGui.pBuildFrm.Buttons[j*3+i].UnitType	= -1;
						ShGui.pBuildFrm.Buttons[j*3+i].Enabled	= true;
						u = SH.Units[x,y]; 
						if (u != null || SH.GetTerrain(x, y) == Terrain.Water)
						{
							ShGui.pBuildFrm.Buttons[j*3+i].Enabled=false;
						}
						x++;
					}
					x = (ushort)(SH.SEL_X-1);
					y++;
				}
				cmd.SetPW(1,1,Convert.ToUInt16(SH.SEL_X));
				cmd.SetPW(1,2,Convert.ToUInt16(SH.SEL_Y));
				
				SH.tcp.Send(cmd);
			}
		}

		/// <summary>
		/// Shoot and Set trap act as a pair of radio items; the checked one decides what MouseDown
		/// sends for a sapper.
		/// </summary>
		private void mu_shoot_Click(object sender, System.EventArgs e)
		{
			mu_shoot.Checked=true;
			mu_laymine.Checked=false;
		}

		private void mu_laymine_Click(object sender, System.EventArgs e)
		{
			mu_shoot.Checked=false;
			mu_laymine.Checked=true;
		}

		private void btnAbility_MouseUp(object sender, System.Windows.Forms.MouseEventArgs e)
		{
			TransmitTypes.Unit u = SH.Units[SH.SEL_X,SH.SEL_Y];
			// The shoot or trap menu pops up only while the button is pressed and the selected
			// unit is one of your own sappers.
			if (btnAbility.Down && u!=null && u.id_tbl_player == SH.UID && u.type == Unit.Type.UNIT_SAPPER)
			{
				minermenu.Show(btnAbility,new Point(1,1));
			}
		}

		private void btnALeft_Click(object sender, System.EventArgs e)
		{
			// Scroll is followed by SetButtons so the two visible artefact slots show the new
			// range.
			ArtsHolder.Scroll(-1);
			ArtsHolder.SetButtons();
		}

		private void btn_artefact_Click(object sender, System.Windows.Forms.MouseEventArgs e)
		{
			ArtsHolder.ClickButton(sender);
		}

		private void btnARight_Click(object sender, System.EventArgs e)
		{
			ArtsHolder.Scroll(1);
			ArtsHolder.SetButtons();
		}

		private void btnArtDrop_Click(object sender, System.Windows.Forms.MouseEventArgs e)
		{
			ArtsHolder.DropDownArtefact();
		}

		private void btnArtBurn_Click(object sender, System.Windows.Forms.MouseEventArgs e)
		{
			ArtsHolder.BurnArtefact();
		}

		private void btnArtUse_Click(object sender, System.Windows.Forms.MouseEventArgs e)
		{
			ArtsHolder.UseArtefact();
		}

		private void mu_ai_Click(object sender, System.EventArgs e)
		{
			ArtsHolder.GetArtefactInfo();
		}

		private void mu_letter_Click(object sender, System.EventArgs e)
		{
			// An id of 0 opens the messenger without a specific message; this form stays hidden
			// until something shows it again.
			Solnevo.msgForm frm = new msgForm( 0 );
			frm.Show();
			this.Hide();
		}

		private void mu_ut_disband_Click(object sender, System.EventArgs e)
		{
			// The default button is Yes. The disband request carries the selected cell.
			DialogResult res = MessageBox.Show("Are you sure you wish to disband this unit?","Attention",MessageBoxButtons.YesNo,MessageBoxIcon.Question,MessageBoxDefaultButton.Button1);
			if (res == DialogResult.Yes)
			{
				CTCPCmd cm = new CTCPCmd( TCP_CMD.CMD_CANCEL_UNIT );
				cm.SetPW( 1, 1, SH.SEL_X );
				cm.SetPW( 1, 2, SH.SEL_Y );
				SH.tcp.Send( cm );
			}
		}

		private void mu_ut_powerup_Click(object sender, System.EventArgs e)
		{
			// Power-up is sent only when the party's NoRandom setting is 0. It carries the unit
			// owner's id as parameter 1 and the cell as parameter 2.
			if (SH.Party[TransmitTypes.PartyDescription.PD.NoRandom] == 0)
			{
				CTCPCmd cm = new CTCPCmd( TCP_CMD.CMD_POWERUP_UNIT );
                Solnevo.TransmitTypes.Unit u = SH.Units[SH.SEL_X, SH.SEL_Y];
                if (u != null)
                {
                    cm.SetP(1, u.id_tbl_player);
                    cm.SetPW(2, 1, SH.SEL_X);
                    cm.SetPW(2, 2, SH.SEL_Y);
                    SH.tcp.Send(cm);

                    SH.Output(MessageType.MSG_NOTICE, "PowerUp unit !!!", DateTime.Now, SH.SEL_X, SH.SEL_Y, 0, true, false);
                }
			}
			else
			{
				SH.Output(Shared.MessageType.MSG_NOTICE,"This feature is only available for parties with random events.",DateTime.Now,0,0,0,true,false);
			}
		}

		private void mu_ut_transfer_Click(object sender, System.EventArgs e)
		{
		
		}

		private void btnMiniMap_Click(object sender, System.EventArgs e)
		{
			SH.Post(SH.State.MinimapStart);
		}

		private void menuItem9_Click(object sender, System.EventArgs e)
		{
			_regFrm frm = new _regFrm(false);
			frm.Show();
			this.Hide();
		}

		private void menuItem10_Click(object sender, System.EventArgs e)
		{
			Solnevo._settFrm frm = new _settFrm();
			frm.Show();
			this.Hide();
		}

		private void menuItem12_Click(object sender, System.EventArgs e)
		{
			// The default is No. Confirming sends the give-up command and then posts ExitParty and
			// QuitNetwork, in that order.
			DialogResult dres = MessageBox.Show("Please, be carefull! You you choose YES, you will be banished from this party forever!","Surrender",MessageBoxButtons.YesNo,MessageBoxIcon.Question,MessageBoxDefaultButton.Button2);
			if (dres == DialogResult.Yes)
			{
				CTCPCmd cm = new CTCPCmd( TCP_CMD.CMD_GIVE_UP );
				SH.tcp.Send( cm );
				SH.Post(SH.State.ExitParty);
                SH.Post( SH.State.QuitNetwork );
			}
		}

		/// <summary>
		/// The notice is chosen from the state before the flip. For example, an unchecked item
		/// prints "ON" and then becomes checked. Every click sends the same toggle command with no
		/// parameters.
		/// </summary>
		private void menuItem13_Click(object sender, System.EventArgs e)
		{
			if (mu_test_combat.Checked)
				SH.Output(Solnevo.Shared.MessageType.MSG_NOTICE,"Test combat mode is OFF.",System.DateTime.Now,0,0,0,true,false);
			else
				SH.Output(Solnevo.Shared.MessageType.MSG_NOTICE,"Test combat mode is ON.",System.DateTime.Now,0,0,0,true,false);
			mu_test_combat.Checked=!mu_test_combat.Checked;
			CTCPCmd cm = new CTCPCmd(TCP_CMD.CMD_TEST_COMBAT_MODE);
			SH.tcp.Send(cm);
		}

		private void mu_vote_Click(object sender, System.EventArgs e)
		{
			CTCPCmd cm = new CTCPCmd( TCP_CMD.CMD_SET_VOTE );
			// Sends 1 when the item is unchecked and 0 when checked. The Checked state itself is
			// not changed here.
			cm.SetPB( 1, 1, (mu_vote.Checked?(byte)0:(byte)1) );
			SH.tcp.Send( cm );
		}

		private void menuItem13_Click_1(object sender, System.EventArgs e)
		{
			SH.tcp.Send( new CTCPCmd( TCP_CMD.CMD_GET_PROFIT));
		}

        private void menuItem14_Click(object sender, System.EventArgs e)
        {
            // Net profit is income minus upkeep. For example, 120 income and 45 upkeep gives 75
            // per tick. The report is shown as a notice and is not sent anywhere.
            string m = "Your gold: " + SH.Gold.ToString() + "\r\n";
            m += "Your income: " + SH.Income.ToString() + "\r\n";
            m += "Your upkeep: " + SH.Upkeep.ToString() + "\r\n";
            m += "Your net profit each tick: " + (SH.Income - SH.Upkeep).ToString() + "\r\n";
            m += "Buildings: " + SH.Buildings.ToString();
            SH.Output(MessageType.MSG_NOTICE, m,System.DateTime.Now, 0, 0, 0, true, false);
        }

        private void menuItem15_Click(object sender, System.EventArgs e)
        {
            // Opens the party ratings page in the browser, with the current party id appended as
            // the uid parameter.
            WinAPI.API.OpenIE("www.game-portal.example/rating_parties.php?minib=1&cut=1&uid=" + SH.Party.id.ToString());
        }
	}
}
