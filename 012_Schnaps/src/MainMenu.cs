/*
 * Borderless 187×113 menu form for a card game, drawn as one bitmap with image buttons stacked in
 * a single column. It keeps the owning Form1 and works through that form's game, sound and timer2
 * members. New creates or reuses the Game and starts a round, Deal deals the next one, and Exit
 * quits the game and calls the owner's Exit. The three mode buttons write Config.GameMode and swap
 * images so that the chosen mode shows its "down" picture. Every control starts hidden; ShowAll
 * and HideAll toggle them together.
 */
using System;
using System.Windows.Forms;
using System.Drawing;
using SchnapsLibrary;
using OpenNETCF.Win32;

namespace Schnaps
{
	/// <summary>
	/// Summary description for MainMenu.
	/// </summary>
	public class MainMenu : System.Windows.Forms.Form
	{
		#region Designer
		private System.Windows.Forms.PictureBox picMode;
        private System.Windows.Forms.PictureBox picSpliter;
		#endregion

		/// <summary>
		/// Owning form. Its game field is created, dealt and cleared here, and its sound and timer2
		/// are used when the menu hides.
		/// </summary>
		private Form1 frm;
        /// <summary>
        /// Background bitmap, loaded once per instance and painted at the origin on every OnPaint.
        /// </summary>
        private Bitmap back = SchnapsLibrary2.Resources.GetImage("menuBack");

		private OpenNETCF.Windows.Forms.ButtonEx btnExit;
        private OpenNETCF.Windows.Forms.ButtonEx btnDeal;
        private OpenNETCF.Windows.Forms.ButtonEx btnNew;
        private OpenNETCF.Windows.Forms.ButtonEx btnHvsC;
        private OpenNETCF.Windows.Forms.ButtonEx btnHvsHBT;
        private OpenNETCF.Windows.Forms.ButtonEx btnHvsH;
		#region Constructor & Destructor

		public MainMenu(Form1 forma)
		{
			frm = forma;
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();
			
			// ShowMenu and Init only assign images to controls, so both must run after
			// InitializeComponent has created them. ShowMenu reflects Config.GameMode as it is at
			// construction; after that only the click handlers change the mode images.
			ShowMenu();
			Init();
		}
        #endregion Constructor & Destructor

        /// <summary>
        /// Handles of paint event.
        /// </summary>
        /// <param name="e">Paint event parameters</param>
        protected override void OnPaint(PaintEventArgs e)
        {
            // The bitmap is drawn unscaled at the origin and the background is never erased, so
            // the image alone has to cover the 187×113 client area.
            e.Graphics.DrawImage(back, 0, 0);
        }

        /// <summary>
        /// Handles of backgound paint event. Do nothing.
        /// </summary>
        /// <param name="e">Paint background event parameters</param>
        protected override void OnPaintBackground(PaintEventArgs e)
        {
            //Do nothing.
        }
		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			base.Dispose( disposing );
		}

        /// <summary>
        /// Init menu with images
        /// </summary>
        private void Init()
        {
            // Deal, Exit and New get separate normal and pressed images. The three mode buttons
            // are set in ShowMenu instead.
            btnDeal.BackgroundImage = SchnapsLibrary2.Resources.GetImage("mnuDeal");
            btnExit.BackgroundImage = SchnapsLibrary2.Resources.GetImage("mnuExit");
            btnDeal.BackgroundImagePressed = SchnapsLibrary2.Resources.GetImage("mnuDealdown");
            btnExit.BackgroundImagePressed = SchnapsLibrary2.Resources.GetImage("mnuExitdown");
            picMode.Image = SchnapsLibrary2.Resources.GetImage("mnuMode");

            btnNew.BackgroundImage = SchnapsLibrary2.Resources.GetImage("mnuNew");
            btnNew.BackgroundImagePressed = SchnapsLibrary2.Resources.GetImage("mnuNewdown");

            picSpliter.Image = SchnapsLibrary2.Resources.GetImage("mnuSpliter");
        }

        /// <summary>
        /// Show the menu, checking current game mode.
        /// </summary>
        private void ShowMenu()
        {
            // Each mode button shows its "down" image when its mode is current, and its pressed
            // image is set to the same bitmap so a tap does not change its look. If GameMode
            // matches none of the three, all three show their normal image.
            if (Config.GameMode == Mode.HvsC)
            {
                btnHvsC.BackgroundImage = SchnapsLibrary2.Resources.GetImage("mnuHvsCdown");
                btnHvsC.BackgroundImagePressed = btnHvsC.BackgroundImage;
            }
            else
            {
                btnHvsC.BackgroundImage = SchnapsLibrary2.Resources.GetImage("mnuHvsC");
                btnHvsC.BackgroundImagePressed = btnHvsC.BackgroundImage;
            }

            if (Config.GameMode == Mode.HvsHBT)
            {
                btnHvsHBT.BackgroundImage = SchnapsLibrary2.Resources.GetImage("mnuHvsHBTdown");
                btnHvsHBT.BackgroundImagePressed = btnHvsHBT.BackgroundImage;
            }
            else
            {
                btnHvsHBT.BackgroundImage = SchnapsLibrary2.Resources.GetImage("mnuHvsHBT");
                btnHvsHBT.BackgroundImagePressed = btnHvsHBT.BackgroundImage;
            }

            if (Config.GameMode == Mode.HvsH)
            {
                btnHvsH.BackgroundImage = SchnapsLibrary2.Resources.GetImage("mnuHvsHdown");
                btnHvsH.BackgroundImagePressed = btnHvsH.BackgroundImage;
            }
            else
            {
                btnHvsH.BackgroundImage = SchnapsLibrary2.Resources.GetImage("mnuHvsH");
                btnHvsH.BackgroundImagePressed = btnHvsH.BackgroundImage;
            }
        }

        /// <summary>
        /// Hide the menu, bring main form to front.
        /// </summary>
        internal void HideMenu()
        {
            // Hiding the controls first leaves only the painted background showing on this form.
            this.HideAll();

            frm.timer2.Enabled = true;//run timer to show main form to front, by using timer
            this.BringToFront();
        }

		/// <summary>
		/// Lays out one column at x=0, from top to bottom: picMode 0–15, btnHvsH 15–27, btnHvsHBT
		/// 27–39, btnHvsC 39–51, picSpliter 51–63, btnNew 63–79, btnDeal 79–95 and btnExit 95–113,
		/// which exactly fills the 113-pixel client height. The form is placed at x=-187, its own
		/// width, so it starts fully off the left edge.
		/// </summary>
		private void InitializeComponent()
		{
            this.picMode = new System.Windows.Forms.PictureBox();
            this.picSpliter = new System.Windows.Forms.PictureBox();
            this.btnExit = new OpenNETCF.Windows.Forms.ButtonEx();
            this.btnDeal = new OpenNETCF.Windows.Forms.ButtonEx();
            this.btnNew = new OpenNETCF.Windows.Forms.ButtonEx();
            this.btnHvsC = new OpenNETCF.Windows.Forms.ButtonEx();
            this.btnHvsHBT = new OpenNETCF.Windows.Forms.ButtonEx();
            this.btnHvsH = new OpenNETCF.Windows.Forms.ButtonEx();
            // 
            // picMode
            // 
            this.picMode.Size = new System.Drawing.Size(187, 15);
            this.picMode.Visible = false;
            // 
            // picSpliter
            // 
            this.picSpliter.Location = new System.Drawing.Point(0, 51);
            this.picSpliter.Size = new System.Drawing.Size(187, 12);
            this.picSpliter.Visible = false;
            // 
            // btnExit
            // 
            this.btnExit.BorderStyle = System.Windows.Forms.BorderStyle.None;
            this.btnExit.ImageAlign = OpenNETCF.Drawing.ContentAlignment.MiddleCenter;
            this.btnExit.Location = new System.Drawing.Point(0, 95);
            this.btnExit.Size = new System.Drawing.Size(187, 18);
            this.btnExit.TransparentImage = false;
            this.btnExit.Visible = false;
            this.btnExit.Click += new EventHandler(btnExit_Click);
            // 
            // btnDeal
            // 
            this.btnDeal.BorderStyle = System.Windows.Forms.BorderStyle.None;
            this.btnDeal.ImageAlign = OpenNETCF.Drawing.ContentAlignment.MiddleCenter;
            this.btnDeal.Location = new System.Drawing.Point(0, 79);
            this.btnDeal.Size = new System.Drawing.Size(187, 16);
            this.btnDeal.TransparentImage = false;
            this.btnDeal.Visible = false;
            this.btnDeal.Click += new EventHandler(this.btnDeal_Click);
            // 
            // btnNew
            // 
            this.btnNew.BorderStyle = System.Windows.Forms.BorderStyle.None;
            this.btnNew.ImageAlign = OpenNETCF.Drawing.ContentAlignment.MiddleCenter;
            this.btnNew.Location = new System.Drawing.Point(0, 63);
            this.btnNew.Size = new System.Drawing.Size(187, 16);
            this.btnNew.TransparentImage = false;
            this.btnNew.Visible = false;
            this.btnNew.Click += new System.EventHandler(this.btnNew_Click);
            // 
            // btnHvsC
            // 
            this.btnHvsC.BorderStyle = System.Windows.Forms.BorderStyle.None;
            this.btnHvsC.ImageAlign = OpenNETCF.Drawing.ContentAlignment.MiddleCenter;
            this.btnHvsC.Location = new System.Drawing.Point(0, 39);
            this.btnHvsC.Size = new System.Drawing.Size(187, 12);
            this.btnHvsC.TransparentImage = false;
            this.btnHvsC.Visible = false;
            this.btnHvsC.Click += new System.EventHandler(this.btnHvsC_Click);
            // 
            // btnHvsHBT
            // 
            this.btnHvsHBT.BorderStyle = System.Windows.Forms.BorderStyle.None;
            this.btnHvsHBT.ImageAlign = OpenNETCF.Drawing.ContentAlignment.MiddleCenter;
            this.btnHvsHBT.Location = new System.Drawing.Point(0, 27);
            this.btnHvsHBT.Size = new System.Drawing.Size(187, 12);
            this.btnHvsHBT.TransparentImage = false;
            this.btnHvsHBT.Visible = false;
            this.btnHvsHBT.Click += new System.EventHandler(this.btnHvsHBT_Click);
            // 
            // btnHvsH
            // 
            this.btnHvsH.BorderStyle = System.Windows.Forms.BorderStyle.None;
            this.btnHvsH.ImageAlign = OpenNETCF.Drawing.ContentAlignment.MiddleCenter;
            this.btnHvsH.Location = new System.Drawing.Point(0, 15);
            this.btnHvsH.Size = new System.Drawing.Size(187, 12);
            this.btnHvsH.TransparentImage = false;
            this.btnHvsH.Visible = false;
            this.btnHvsH.Click += new System.EventHandler(this.btnHvsH_Click);
            // 
            // MainMenu
            // 
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None;
            this.ClientSize = new System.Drawing.Size(187, 113);
            this.Controls.Add(this.btnHvsH);
            this.Controls.Add(this.btnHvsHBT);
            this.Controls.Add(this.btnHvsC);
            this.Controls.Add(this.btnNew);
            this.Controls.Add(this.btnDeal);
            this.Controls.Add(this.btnExit);
            this.Controls.Add(this.picMode);
            this.Controls.Add(this.picSpliter);
            this.StartPosition = System.Windows.Forms.FormStartPosition.Manual;
            this.Location = new System.Drawing.Point(-187, 198);
            this.Text = "Menu";
            this.Deactivate += new System.EventHandler(this.Menu_Deactivate);
        }

        /// <summary>
        /// Handles of menu's deactivate event.
        /// </summary>
        /// <param name="sender">Form sender.</param>
        /// <param name="e">Event parameters.</param>
        private void Menu_Deactivate(object sender, EventArgs e)
        {
            // Left 0 means the menu is fully on screen. Losing focus there hides it and plays the
            // sliding sound, while deactivation at any other position is ignored.
            if (this.Left == 0)
            {
                HideMenu();
                frm.sound.Play(frm.sound.Sliding);
            }
        }

        /// <summary>
        /// Show all buttons
        /// </summary>
        public void ShowAll()
        {
            // All eight controls are created hidden, so this is what makes the menu content
            // appear.
            picMode.Visible = true;
            picSpliter.Visible = true;
            btnExit.Visible = true;
            btnNew.Visible = true;
            btnDeal.Visible = true;
            btnHvsC.Visible = true;
            btnHvsH.Visible = true;
            btnHvsHBT.Visible = true;
        }

        /// <summary>
        /// Hide all buttons.
        /// </summary>
        public void HideAll()
        {
            picMode.Visible = false;
            picSpliter.Visible = false;
            btnExit.Visible = false;
            btnNew.Visible = false;
            btnDeal.Visible = false;
            btnHvsC.Visible = false;
            btnHvsH.Visible = false;
            btnHvsHBT.Visible = false;
        }

        /// <summary>
        /// Handles of btn exit click event.
        /// </summary>
        /// <param name="sender">btnExit.</param>
        /// <param name="e">Click event parameters.</param>
		private void btnExit_Click(object sender, EventArgs e)
		{
            // Quits any running game and then the owning form.
            Exit();
		}

        /// <summary>
        /// Handles of btn deal click event.
        /// </summary>
        /// <param name="sender">btnDeal.</param>
        /// <param name="e">Click event parameters.</param>
        private void btnDeal_Click(object sender, EventArgs e)
        {
            // Refresh forces the button to redraw immediately, before the deal work runs.
            btnDeal.Refresh();

            // When no game has been created yet, nothing happens and the menu stays open.
            if (frm.game != null)
            {
                // For an unregistered copy, dealing continues only when both players have exactly
                // 7 GlobalPoints. For example, 7 and 5 fails the test, so the game is quit and the
                // owner exits instead of dealing.
                if (!Config.Registered)
                    if (frm.game.Player1.GlobalPoints != 7 || frm.game.Player2.GlobalPoints != 7)
                    {
                        Exit();
                        return;
                    }
                frm.game.Deal();
                HideMenu();
            }
        }

        /// <summary>
		/// Exit from the game
		/// </summary>
        private void Exit()
        {
            // Quit runs only on an existing game. frm.game is cleared afterward, so a later New
            // builds a fresh Game and Deal does nothing.
            if (frm.game != null)
                frm.game.Quit();

            frm.game = null;
            frm.Exit();
        }

        /// <summary>
        /// Handles of btn new click event.
        /// </summary>
        /// <param name="sender">btnNew.</param>
        /// <param name="e">Click event parameters.</param>
        private void btnNew_Click(object sender, EventArgs e)
        {
            btnNew.Refresh();

            // The Game is created and its three events are wired to the owner's handlers only
            // once. Later New clicks reuse that Game, so the handlers are not subscribed a second
            // time.
            if (frm.game == null)
            {
                frm.game = new Game();
                frm.game.IncomingMessage += new RemoteEvent(frm.game_IncomingMessage);
                frm.game.NewGameStarted += new GameEventArgs(frm.game_NewGameStarted);
                frm.game.GameDealed += new GameEventArgs(frm.game_GameDealed);
            }

            frm.game.StartNewGame(Convert.ToBoolean(Config.GermanSuit));
            HideMenu();
        }

        /// <summary>
        /// Handles of btn human-vs-cpu (btnHvsC) click event.
        /// </summary>
        /// <param name="sender">btnHvsC</param>
        /// <param name="e">Click event parameters.</param>
        private void btnHvsC_Click(object sender, EventArgs e)
        {
            // Follows the same image rule as ShowMenu: the chosen button gets its "down" image for
            // both states, and the other two revert to normal.
            btnHvsC.BackgroundImage = SchnapsLibrary2.Resources.GetImage("mnuHvsCdown");
            btnHvsHBT.BackgroundImage = SchnapsLibrary2.Resources.GetImage("mnuHvsHBT");
            btnHvsH.BackgroundImage = SchnapsLibrary2.Resources.GetImage("mnuHvsH");

            btnHvsC.BackgroundImagePressed = SchnapsLibrary2.Resources.GetImage("mnuHvsCdown");
            btnHvsHBT.BackgroundImagePressed = SchnapsLibrary2.Resources.GetImage("mnuHvsHBT");
            btnHvsH.BackgroundImagePressed = SchnapsLibrary2.Resources.GetImage("mnuHvsH");

            // Only the stored mode changes here; no game is restarted.
            Config.GameMode = Mode.HvsC;
        }

        /// <summary>
        /// Handles of btn Human Vs Human BT (btnHvsHBT) click event.
        /// </summary>
        /// <param name="sender">btnHvsHBT</param>
        /// <param name="e">Click event parameters.</param>
        private void btnHvsHBT_Click(object sender, EventArgs e)
        {
            // Same pattern as btnHvsC_Click, with HvsHBT as the highlighted mode.
            btnHvsC.BackgroundImage = SchnapsLibrary2.Resources.GetImage("mnuHvsC");
            btnHvsHBT.BackgroundImage = SchnapsLibrary2.Resources.GetImage("mnuHvsHBTdown");
            btnHvsH.BackgroundImage = SchnapsLibrary2.Resources.GetImage("mnuHvsH");

            btnHvsC.BackgroundImagePressed = SchnapsLibrary2.Resources.GetImage("mnuHvsC");
            btnHvsHBT.BackgroundImagePressed = SchnapsLibrary2.Resources.GetImage("mnuHvsHBTdown");
            btnHvsH.BackgroundImagePressed = SchnapsLibrary2.Resources.GetImage("mnuHvsH");

            Config.GameMode = Mode.HvsHBT;
        }

        /// <summary>
        /// Handles of btn human-vs-human (btnHvsH) click event.
        /// </summary>
        /// <param name="sender">btnHvsH</param>
        /// <param name="e">Click event parameters.</param>
        private void btnHvsH_Click(object sender, EventArgs e)
        {
            // Same pattern again, with HvsH highlighted and stored.
            btnHvsC.BackgroundImage = SchnapsLibrary2.Resources.GetImage("mnuHvsC");
            btnHvsHBT.BackgroundImage = SchnapsLibrary2.Resources.GetImage("mnuHvsHBT");
            btnHvsH.BackgroundImage = SchnapsLibrary2.Resources.GetImage("mnuHvsHdown");

            btnHvsC.BackgroundImagePressed = SchnapsLibrary2.Resources.GetImage("mnuHvsC");
            btnHvsHBT.BackgroundImagePressed = SchnapsLibrary2.Resources.GetImage("mnuHvsHBT");
            btnHvsH.BackgroundImagePressed = SchnapsLibrary2.Resources.GetImage("mnuHvsHdown");

            Config.GameMode = Mode.HvsH;
        }
	}
}
