/*
 * Builds and runs the single 240×320 game screen for a two-player card game on a Windows CE
 * device, turning player actions into calls on a Game object and its events back into pictures.
 * Fourteen button slots in the cards array hold the two hands, the two table cards, the face-up
 * trump and the stock. Small picture boxes show score and stock-count digits. The constructor
 * loads Config, creates the Settings and MainMenu forms and wires the buttons. game_NewGameStarted
 * must run before play, because it clears the game's handlers and attaches this form's handlers,
 * which then redraw slots and digits as the game raises events. Two timers slide the menu in and
 * out, and messages from other threads are marshalled back through Invoke before they are shown.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Text;
using System.Windows.Forms;
using SchnapsLibrary;
using SchnapsLibrary2;
using System.Runtime.InteropServices;

namespace Schnaps
{
    /// <summary>
    /// Most state is in the cards slots. Indices 0–4 are Player1's hand along the bottom, 5–9 are
    /// Player2's hand along the top from right to left, 10 and 11 are the table, 12 is the face-up
    /// trump and 13 is the stock back.
    /// </summary>
    public class Form1 : System.Windows.Forms.Form
    {
        #region Designer variables, properties and contstructor
        private System.Windows.Forms.MainMenu mainMenu1;
		private PictureBox picGlobal2P2;
		private PictureBox picGlobal1P2;
		public PictureBox picPoints2P2;
		public System.Windows.Forms.PictureBox picPoints1P2;
		private System.Windows.Forms.PictureBox picGlobal2P1;
		private System.Windows.Forms.PictureBox picGlobal1P1;
		public System.Windows.Forms.PictureBox picPoints2P1;
		public System.Windows.Forms.PictureBox picPoints1P1;
		public System.Windows.Forms.Timer timer1;
        public System.Windows.Forms.Timer timer2;
        #endregion

        #region Members, events, methods
        /// <summary>
        /// P/Invoke into coredll.dll, the Windows CE core library, used only by GetDeviceID.
        /// </summary>
        [DllImport("coredll.dll", EntryPoint = "KernelIoControl")]
        private static extern bool KernelIoControl(int IoControlCode, IntPtr InputBuffer, int InputBufferSize, byte[] OutputBuffer, int OutputBufferSize, ref int BytesReturned);
        /// <summary>
        /// Bound to ShowMessageBox in the constructor, so game_IncomingMessage can pass it to
        /// Invoke from a worker thread.
        /// </summary>
        public EventHandler remoteCall;
        private Settings sett;
        private MainMenu menu;
        internal Game game = null;
        /// <summary>
        /// Holds the text for ShowMessageBox. It is written before the UI-thread call because
        /// EventHandler cannot carry a string.
        /// </summary>
        internal string message = "";
        private Bitmap backgroundImage;
        internal System.Windows.Forms.PictureBox picZvanje;
        private System.Windows.Forms.PictureBox picOrderP1;
        private System.Windows.Forms.PictureBox picOrderP2;
        private OpenNETCF.Windows.Forms.ButtonEx card4;
        private OpenNETCF.Windows.Forms.ButtonEx card2;
        private OpenNETCF.Windows.Forms.ButtonEx card14;
        private OpenNETCF.Windows.Forms.ButtonEx card3;
        private OpenNETCF.Windows.Forms.ButtonEx card13;
        private OpenNETCF.Windows.Forms.ButtonEx card6;
        private OpenNETCF.Windows.Forms.ButtonEx card7;
        private OpenNETCF.Windows.Forms.ButtonEx card11;
        private OpenNETCF.Windows.Forms.ButtonEx card8;
        private OpenNETCF.Windows.Forms.ButtonEx card10;
        private OpenNETCF.Windows.Forms.ButtonEx card1;
        private OpenNETCF.Windows.Forms.ButtonEx card5;
        private OpenNETCF.Windows.Forms.ButtonEx card12;
        private OpenNETCF.Windows.Forms.ButtonEx btnReplaceP1;
        private OpenNETCF.Windows.Forms.ButtonEx btnZv20P1;
        private OpenNETCF.Windows.Forms.ButtonEx btnZv40P1;
        private OpenNETCF.Windows.Forms.ButtonEx btnOpenP1;
        private OpenNETCF.Windows.Forms.ButtonEx btnOpenP2;
        private OpenNETCF.Windows.Forms.ButtonEx btnReplaceP2;
        private OpenNETCF.Windows.Forms.ButtonEx btnTricksP2;
        private OpenNETCF.Windows.Forms.ButtonEx btnTricksP1;
        private OpenNETCF.Windows.Forms.ButtonEx btnZv40P2;
        private OpenNETCF.Windows.Forms.ButtonEx btnZv20P2;
        private OpenNETCF.Windows.Forms.ButtonEx card9;
        private OpenNETCF.Windows.Forms.ButtonEx btnSettings;
        private OpenNETCF.Windows.Forms.ButtonEx btnSound;
        private OpenNETCF.Windows.Forms.ButtonEx btnMenu;
        private OpenNETCF.Windows.Forms.ButtonEx btnBT;
        private SchnapsLibrary2.Info info = new SchnapsLibrary2.Info();
        /// <summary>
        /// Embedded sheet of suit signs. OnPaint cuts sub-rectangles from it, and its top-left
        /// pixel is the colour treated as transparent.
        /// </summary>
        private Bitmap signs = new Bitmap (System.Reflection.Assembly.GetExecutingAssembly().GetManifestResourceStream("Schnaps.splash.bmp"));
        /// <summary>
        /// Filled by PicInit so code can reach a slot by index. Form1_Load tags slots 0–9 with
        /// their index for Cards_Click.
        /// </summary>
        private OpenNETCF.Windows.Forms.ButtonEx[] cards = new OpenNETCF.Windows.Forms.ButtonEx[14];
        /// <summary>
        /// Captured while the form is built, so it is the UI thread. game_IncomingMessage compares
        /// against it to decide whether to marshal.
        /// </summary>
        private System.Threading.Thread currThread = System.Threading.Thread.CurrentThread;
		/// <summary>
		/// The order matters. Config is read and the card-back images are loaded before Settings
		/// and MainMenu are created. InitializeComponent must run before PicInit and before any
		/// event hookup, because those touch the controls it creates.
		/// </summary>
		public Form1(Splash sp)
        {
            StartPosition = FormStartPosition.Manual;
            Bounds = new Rectangle(0, 0, 240, 320);

            Text = "";
            Visible = false;
            ControlBox = false;
            remoteCall = new EventHandler (this.ShowMessageBox);
            #region defaultConfig
            // Sets the game mode to HvsC before ReadFromFile, so that value stays in place if the
            // file does not set a mode.
            Config.GameMode = Mode.HvsC;
            Config.ReadFromFile();
            Config.BackgroundImage = Resources.GetImage (Config.BackgroundPath);
            Config.BackgroundRotatedImage = Resources.GetRotatedImage (Config.BackgroundPath);
            #endregion
            sett = new Settings(this);
            menu = new MainMenu(this);
            this.menu.Show();
            InitializeComponent();
            // Background drawn by OnPaint on every repaint.
            backgroundImage = new Bitmap (Resources.GetImage (@"MainBack"));
            PicInit();
            Config.CardBackChanged += new ConfigEventArgs (this.Config_CardBackChanged);
            Config.PlayerNameChanged += new ConfigEvent (this.Config_PlayerNameChanged);
            Config.Message += new RemoteEvent (this.Config_Message);
            // These add a click sound on top of the action handlers InitializeComponent already
            // wired, so one tap runs both. btnSettings is not in this list because
            // btnSettings_Click plays the sound itself.
            btnOpenP1.Click += new EventHandler (this.Button_Click);
            btnTricksP1.Click += new EventHandler (this.Button_Click);
            btnReplaceP1.Click += new EventHandler (this.Button_Click);
            btnZv20P1.Click += new EventHandler (this.Button_Click);
            btnZv40P1.Click += new EventHandler (this.Button_Click);

            btnOpenP2.Click += new EventHandler (this.Button_Click);
            btnTricksP2.Click += new EventHandler (this.Button_Click);
            btnReplaceP2.Click += new EventHandler (this.Button_Click);
            btnZv20P2.Click += new EventHandler (this.Button_Click);
            btnZv40P2.Click += new EventHandler (this.Button_Click);

            btnMenu.Click += new EventHandler (this.Button_Click);
            btnBT.Click += new EventHandler (this.Button_Click);
            btnSound.Click += new EventHandler (this.Button_Click);
            // The splash passed in by the caller stays visible until loading ends, and is hidden
            // here.
            sp.Hide();
            // sound is a field initializer, so it already exists here even though its declaration
            // appears below the constructor.
            if (!sound.SoundsLoaded) info.ShowMess ("Error loading sounds!");
        }
        internal Sounds sound = new Sounds();
        /// <summary>
        /// Maps each designer button to its slot index, then loads the normal and pressed images
        /// for the action and toolbar buttons.
        /// </summary>
        private void PicInit()
        {
            this.cards[0] = this.card1;
            this.cards[1] = this.card2;
            this.cards[2] = this.card3;
            this.cards[3] = this.card4;
            this.cards[4] = this.card5;
            this.cards[5] = this.card6;
            this.cards[6] = this.card7;
            this.cards[7] = this.card8;
            this.cards[8] = this.card9;
            this.cards[9] = this.card10;
            this.cards[10] = this.card11;
            this.cards[11] = this.card12;
            this.cards[12] = this.card13;
            this.cards[13] = this.card14;
            // P1 and P2 variants are separate images, since Player2's controls are drawn for a
            // player facing from the top of the screen.
            btnOpenP1.BackgroundImage = Resources.GetImage (@"OpenP1");
            btnTricksP1.BackgroundImage = Resources.GetImage (@"TricksP1");
            btnReplaceP1.BackgroundImage = Resources.GetImage (@"ReplaceP1");
            btnZv20P1.BackgroundImage = Resources.GetImage (@"20P1");
            btnZv40P1.BackgroundImage = Resources.GetImage (@"40P1");
            btnOpenP2.BackgroundImage = Resources.GetImage (@"OpenP2");
            btnTricksP2.BackgroundImage = Resources.GetImage (@"TricksP2");
            btnReplaceP2.BackgroundImage = Resources.GetImage (@"ReplaceP2");
            btnZv20P2.BackgroundImage = Resources.GetImage (@"20P2");
            btnZv40P2.BackgroundImage = Resources.GetImage (@"40P2");
            btnOpenP1.BackgroundImagePressed = Resources.GetImage (@"OpenP1down");
            btnTricksP1.BackgroundImagePressed = Resources.GetImage (@"TricksP1down");
            btnReplaceP1.BackgroundImagePressed = Resources.GetImage (@"ReplaceP1down");
            btnZv20P1.BackgroundImagePressed = Resources.GetImage (@"20P1down");
            btnZv40P1.BackgroundImagePressed = Resources.GetImage (@"40P1down");
            btnOpenP2.BackgroundImagePressed = Resources.GetImage (@"OpenP2down");
            btnTricksP2.BackgroundImagePressed = Resources.GetImage (@"TricksP2down");
            btnReplaceP2.BackgroundImagePressed = Resources.GetImage (@"ReplaceP2down");
            btnZv20P2.BackgroundImagePressed = Resources.GetImage (@"20P2down");
            btnZv40P2.BackgroundImagePressed = Resources.GetImage (@"40P2down");
            btnMenu.BackgroundImage = Resources.GetImage (@"Menu");
            btnMenu.BackgroundImagePressed = Resources.GetImage (@"Menudown");
            btnSettings.BackgroundImage = Resources.GetImage (@"Settings");
            btnSettings.BackgroundImagePressed = Resources.GetImage (@"Settingsdown");
            btnBT.BackgroundImage = Resources.GetImage (@"BTsmall");
            btnBT.BackgroundImagePressed = Resources.GetImage (@"BTsmalldown");
            // Both the normal and pressed images show the on state, matching the initial value
            // btnSound_Click toggles from.
            btnSound.BackgroundImage = Resources.GetImage (@"soundOn");
            btnSound.BackgroundImagePressed = Resources.GetImage (@"soundOn");
            picOrderP1.Image = Resources.GetImage (@"OrderP1");
            picOrderP2.Image = Resources.GetImage (@"OrderP2");
        }
        protected override void Dispose( bool disposing )
        {
            base.Dispose( disposing );		
        }
		/// <summary>
		/// Designer layout. Player2's controls and digit boxes mirror Player1's across the screen.
		/// Both timers tick every 1 ms, and the menu slide speed comes from the step size in
		/// MenuTick and MenuTick2.
		/// </summary>
		private void InitializeComponent()
		{
			this.mainMenu1 = new System.Windows.Forms.MainMenu();
			this.picZvanje = new System.Windows.Forms.PictureBox();
			this.picGlobal2P2 = new System.Windows.Forms.PictureBox();
			this.picGlobal1P2 = new System.Windows.Forms.PictureBox();
			this.picPoints2P2 = new System.Windows.Forms.PictureBox();
			this.picPoints1P2 = new System.Windows.Forms.PictureBox();
			this.picGlobal2P1 = new System.Windows.Forms.PictureBox();
			this.picGlobal1P1 = new System.Windows.Forms.PictureBox();
			this.picPoints2P1 = new System.Windows.Forms.PictureBox();
			this.picPoints1P1 = new System.Windows.Forms.PictureBox();
			this.timer1 = new System.Windows.Forms.Timer();
			this.timer2 = new System.Windows.Forms.Timer();
			this.picOrderP1 = new System.Windows.Forms.PictureBox();
			this.picOrderP2 = new System.Windows.Forms.PictureBox();
			this.btnReplaceP1 = new OpenNETCF.Windows.Forms.ButtonEx();
			this.card4 = new OpenNETCF.Windows.Forms.ButtonEx();
			this.btnZv20P1 = new OpenNETCF.Windows.Forms.ButtonEx();
			this.card2 = new OpenNETCF.Windows.Forms.ButtonEx();
			this.card14 = new OpenNETCF.Windows.Forms.ButtonEx();
			this.card3 = new OpenNETCF.Windows.Forms.ButtonEx();
			this.btnZv40P1 = new OpenNETCF.Windows.Forms.ButtonEx();
			this.card13 = new OpenNETCF.Windows.Forms.ButtonEx();
			this.card6 = new OpenNETCF.Windows.Forms.ButtonEx();
			this.btnOpenP1 = new OpenNETCF.Windows.Forms.ButtonEx();
			this.card7 = new OpenNETCF.Windows.Forms.ButtonEx();
			this.card11 = new OpenNETCF.Windows.Forms.ButtonEx();
			this.card8 = new OpenNETCF.Windows.Forms.ButtonEx();
			this.card10 = new OpenNETCF.Windows.Forms.ButtonEx();
			this.btnOpenP2 = new OpenNETCF.Windows.Forms.ButtonEx();
			this.btnReplaceP2 = new OpenNETCF.Windows.Forms.ButtonEx();
			this.btnTricksP2 = new OpenNETCF.Windows.Forms.ButtonEx();
			this.card1 = new OpenNETCF.Windows.Forms.ButtonEx();
			this.card5 = new OpenNETCF.Windows.Forms.ButtonEx();
			this.btnTricksP1 = new OpenNETCF.Windows.Forms.ButtonEx();
			this.card12 = new OpenNETCF.Windows.Forms.ButtonEx();
			this.btnZv40P2 = new OpenNETCF.Windows.Forms.ButtonEx();
			this.btnZv20P2 = new OpenNETCF.Windows.Forms.ButtonEx();
			this.card9 = new OpenNETCF.Windows.Forms.ButtonEx();
			this.btnSettings = new OpenNETCF.Windows.Forms.ButtonEx();
			this.btnSound = new OpenNETCF.Windows.Forms.ButtonEx();
			this.btnMenu = new OpenNETCF.Windows.Forms.ButtonEx();
			this.btnBT = new OpenNETCF.Windows.Forms.ButtonEx();
			// picZvanje
			this.picZvanje.Location = new System.Drawing.Point(103, 149);
			this.picZvanje.Size = new System.Drawing.Size(35, 23);
			this.picZvanje.Visible = false;
			// picGlobal2P2
			this.picGlobal2P2.Location = new System.Drawing.Point(114, 106);
			this.picGlobal2P2.Size = new System.Drawing.Size(9, 16);
			this.picGlobal2P2.Visible = false;
			// picGlobal1P2
			this.picGlobal1P2.Location = new System.Drawing.Point(123, 106);
			this.picGlobal1P2.Size = new System.Drawing.Size(9, 16);
			this.picGlobal1P2.Visible = false;
			// picPoints2P2
			this.picPoints2P2.Location = new System.Drawing.Point(15, 106);
			this.picPoints2P2.Size = new System.Drawing.Size(9, 16);
			this.picPoints2P2.Visible = false;
			// picPoints1P2
			this.picPoints1P2.Location = new System.Drawing.Point(24, 106);
			this.picPoints1P2.Size = new System.Drawing.Size(9, 16);
			this.picPoints1P2.Visible = false;
			// picGlobal2P1
			this.picGlobal2P1.Location = new System.Drawing.Point(123, 199);
			this.picGlobal2P1.Size = new System.Drawing.Size(9, 16);
			this.picGlobal2P1.Visible = false;
			// picGlobal1P1
			this.picGlobal1P1.Location = new System.Drawing.Point(114, 199);
			this.picGlobal1P1.Size = new System.Drawing.Size(9, 16);
			this.picGlobal1P1.Visible = false;
			// picPoints2P1
			this.picPoints2P1.Location = new System.Drawing.Point(218, 199);
			this.picPoints2P1.Size = new System.Drawing.Size(9, 16);
			this.picPoints2P1.Visible = false;
			// picPoints1P1
			this.picPoints1P1.Location = new System.Drawing.Point(209, 199);
			this.picPoints1P1.Size = new System.Drawing.Size(9, 16);
			this.picPoints1P1.Visible = false;
			// timer1
			this.timer1.Interval = 1;
			this.timer1.Tick += new System.EventHandler(this.timer1_Tick);
			// timer2
			this.timer2.Interval = 1;
			this.timer2.Tick += new System.EventHandler(this.timer2_Tick);
			// picOrderP1
			this.picOrderP1.Location = new System.Drawing.Point(182, 201);
			this.picOrderP1.Size = new System.Drawing.Size(11, 12);
			this.picOrderP1.Visible = false;
			// picOrderP2
			this.picOrderP2.Location = new System.Drawing.Point(51, 108);
			this.picOrderP2.Size = new System.Drawing.Size(11, 12);
			this.picOrderP2.Visible = false;
			// btnReplaceP1
			this.btnReplaceP1.BorderStyle = System.Windows.Forms.BorderStyle.None;
			this.btnReplaceP1.ImageAlign = OpenNETCF.Drawing.ContentAlignment.MiddleCenter;
			this.btnReplaceP1.Location = new System.Drawing.Point(103, 225);
			this.btnReplaceP1.Size = new System.Drawing.Size(39, 19);
			this.btnReplaceP1.TransparentImage = false;
			this.btnReplaceP1.Click += new System.EventHandler(this.btnReplaceP1_Click);
			// card4
			this.card4.BorderColor = System.Drawing.Color.Peru;
			this.card4.ImageAlign = OpenNETCF.Drawing.ContentAlignment.MiddleCenter;
			this.card4.Location = new System.Drawing.Point(146, 245);
			this.card4.Size = new System.Drawing.Size(37, 59);
			this.card4.Visible = false;
			this.card4.Click += new System.EventHandler(this.Cards_Click);
			// btnZv20P1
			this.btnZv20P1.BorderStyle = System.Windows.Forms.BorderStyle.None;
			this.btnZv20P1.ImageAlign = OpenNETCF.Drawing.ContentAlignment.MiddleCenter;
			this.btnZv20P1.Location = new System.Drawing.Point(144, 225);
			this.btnZv20P1.Size = new System.Drawing.Size(39, 19);
			this.btnZv20P1.TransparentImage = false;
			this.btnZv20P1.Click += new System.EventHandler(this.btnZv20P1_Click);
			// card2
			this.card2.BorderColor = System.Drawing.Color.Peru;
			this.card2.ImageAlign = OpenNETCF.Drawing.ContentAlignment.MiddleCenter;
			this.card2.Location = new System.Drawing.Point(58, 245);
			this.card2.Size = new System.Drawing.Size(37, 59);
			this.card2.Visible = false;
			this.card2.Click += new System.EventHandler(this.Cards_Click);
			// card14
			this.card14.BorderColor = System.Drawing.Color.Peru;
			this.card14.BorderStyle = System.Windows.Forms.BorderStyle.None;
			this.card14.ImageAlign = OpenNETCF.Drawing.ContentAlignment.MiddleCenter;
			this.card14.Location = new System.Drawing.Point(191, 131);
			this.card14.Size = new System.Drawing.Size(37, 59);
			this.card14.Visible = false;
			this.card14.Click += new System.EventHandler(this.card14_Click);
			// card3
			this.card3.BorderColor = System.Drawing.Color.Peru;
			this.card3.ImageAlign = OpenNETCF.Drawing.ContentAlignment.MiddleCenter;
			this.card3.Location = new System.Drawing.Point(102, 245);
			this.card3.Size = new System.Drawing.Size(37, 59);
			this.card3.Visible = false;
			this.card3.Click += new System.EventHandler(this.Cards_Click);
			// btnZv40P1
			this.btnZv40P1.BorderStyle = System.Windows.Forms.BorderStyle.None;
			this.btnZv40P1.ImageAlign = OpenNETCF.Drawing.ContentAlignment.MiddleCenter;
			this.btnZv40P1.Location = new System.Drawing.Point(185, 225);
			this.btnZv40P1.Size = new System.Drawing.Size(39, 19);
			this.btnZv40P1.TransparentImage = false;
			this.btnZv40P1.Click += new System.EventHandler(this.btnZv40P1_Click);
			// card13
			this.card13.BorderColor = System.Drawing.Color.Peru;
			this.card13.ImageAlign = OpenNETCF.Drawing.ContentAlignment.MiddleCenter;
			this.card13.Location = new System.Drawing.Point(147, 131);
			this.card13.Size = new System.Drawing.Size(37, 59);
			this.card13.Visible = false;
			this.card13.Click += new System.EventHandler(this.card13_Click);
			// card6
			this.card6.BorderColor = System.Drawing.Color.Peru;
			this.card6.ImageAlign = OpenNETCF.Drawing.ContentAlignment.MiddleCenter;
			this.card6.Location = new System.Drawing.Point(190, 16);
			this.card6.Size = new System.Drawing.Size(37, 59);
			this.card6.Visible = false;
			this.card6.Click += new System.EventHandler(this.Cards_Click);
			// btnOpenP1
			this.btnOpenP1.BorderStyle = System.Windows.Forms.BorderStyle.None;
			this.btnOpenP1.ImageAlign = OpenNETCF.Drawing.ContentAlignment.MiddleCenter;
			this.btnOpenP1.Location = new System.Drawing.Point(21, 225);
			this.btnOpenP1.Size = new System.Drawing.Size(39, 19);
			this.btnOpenP1.TransparentImage = false;
			this.btnOpenP1.Click += new System.EventHandler(this.btnOpenP1_Click);
			// card7
			this.card7.BorderColor = System.Drawing.Color.Peru;
			this.card7.ImageAlign = OpenNETCF.Drawing.ContentAlignment.MiddleCenter;
			this.card7.Location = new System.Drawing.Point(146, 16);
			this.card7.Size = new System.Drawing.Size(37, 59);
			this.card7.Visible = false;
			this.card7.Click += new System.EventHandler(this.Cards_Click);
			// card11
			this.card11.BorderColor = System.Drawing.Color.Peru;
			this.card11.ImageAlign = OpenNETCF.Drawing.ContentAlignment.MiddleCenter;
			this.card11.Location = new System.Drawing.Point(15, 131);
			this.card11.Size = new System.Drawing.Size(37, 59);
			this.card11.Visible = false;
			this.card11.Click += new System.EventHandler(this.Table_Click);
			// card8
			this.card8.BorderColor = System.Drawing.Color.Peru;
			this.card8.ImageAlign = OpenNETCF.Drawing.ContentAlignment.MiddleCenter;
			this.card8.Location = new System.Drawing.Point(102, 16);
			this.card8.Size = new System.Drawing.Size(37, 59);
			this.card8.Visible = false;
			this.card8.Click += new System.EventHandler(this.Cards_Click);
			// card10
			this.card10.BorderColor = System.Drawing.Color.Peru;
			this.card10.ImageAlign = OpenNETCF.Drawing.ContentAlignment.MiddleCenter;
			this.card10.Location = new System.Drawing.Point(14, 16);
			this.card10.Size = new System.Drawing.Size(37, 59);
			this.card10.Visible = false;
			this.card10.Click += new System.EventHandler(this.Cards_Click);
			// btnOpenP2
			this.btnOpenP2.BorderStyle = System.Windows.Forms.BorderStyle.None;
			this.btnOpenP2.ImageAlign = OpenNETCF.Drawing.ContentAlignment.MiddleCenter;
			this.btnOpenP2.Location = new System.Drawing.Point(185, 80);
			this.btnOpenP2.Size = new System.Drawing.Size(39, 19);
			this.btnOpenP2.TransparentImage = false;
			this.btnOpenP2.Click += new System.EventHandler(this.btnOpenP2_Click);
			// btnReplaceP2
			this.btnReplaceP2.BorderStyle = System.Windows.Forms.BorderStyle.None;
			this.btnReplaceP2.ImageAlign = OpenNETCF.Drawing.ContentAlignment.MiddleCenter;
			this.btnReplaceP2.Location = new System.Drawing.Point(103, 80);
			this.btnReplaceP2.Size = new System.Drawing.Size(39, 19);
			this.btnReplaceP2.TransparentImage = false;
			this.btnReplaceP2.Click += new System.EventHandler(this.btnReplaceP2_Click);
			// btnTricksP2
			this.btnTricksP2.BorderStyle = System.Windows.Forms.BorderStyle.None;
			this.btnTricksP2.ImageAlign = OpenNETCF.Drawing.ContentAlignment.MiddleCenter;
			this.btnTricksP2.Location = new System.Drawing.Point(144, 80);
			this.btnTricksP2.Size = new System.Drawing.Size(39, 19);
			this.btnTricksP2.TransparentImage = false;
			this.btnTricksP2.Click += new System.EventHandler(this.btnTricksP2_Click);
			// card1
			this.card1.BorderColor = System.Drawing.Color.Peru;
			this.card1.ImageAlign = OpenNETCF.Drawing.ContentAlignment.MiddleCenter;
			this.card1.Location = new System.Drawing.Point(14, 245);
			this.card1.Size = new System.Drawing.Size(37, 59);
			this.card1.Visible = false;
			this.card1.Click += new System.EventHandler(this.Cards_Click);
			// card5
			this.card5.BorderColor = System.Drawing.Color.Peru;
			this.card5.ImageAlign = OpenNETCF.Drawing.ContentAlignment.MiddleCenter;
			this.card5.Location = new System.Drawing.Point(190, 245);
			this.card5.Size = new System.Drawing.Size(37, 59);
			this.card5.Visible = false;
			this.card5.Click += new System.EventHandler(this.Cards_Click);
			// btnTricksP1
			this.btnTricksP1.BorderStyle = System.Windows.Forms.BorderStyle.None;
			this.btnTricksP1.ImageAlign = OpenNETCF.Drawing.ContentAlignment.MiddleCenter;
			this.btnTricksP1.Location = new System.Drawing.Point(62, 225);
			this.btnTricksP1.Size = new System.Drawing.Size(39, 19);
			this.btnTricksP1.TransparentImage = false;
			this.btnTricksP1.Click += new System.EventHandler(this.btnTricksP1_Click);
			// card12
			this.card12.BorderColor = System.Drawing.Color.Peru;
			this.card12.ImageAlign = OpenNETCF.Drawing.ContentAlignment.MiddleCenter;
			this.card12.Location = new System.Drawing.Point(59, 131);
			this.card12.Size = new System.Drawing.Size(37, 59);
			this.card12.Visible = false;
			this.card12.Click += new System.EventHandler(this.Table_Click);
			// btnZv40P2
			this.btnZv40P2.BorderStyle = System.Windows.Forms.BorderStyle.None;
			this.btnZv40P2.ImageAlign = OpenNETCF.Drawing.ContentAlignment.MiddleCenter;
			this.btnZv40P2.Location = new System.Drawing.Point(21, 80);
			this.btnZv40P2.Size = new System.Drawing.Size(39, 19);
			this.btnZv40P2.TransparentImage = false;
			this.btnZv40P2.Click += new System.EventHandler(this.btnZv40P2_Click);
			// btnZv20P2
			this.btnZv20P2.BorderStyle = System.Windows.Forms.BorderStyle.None;
			this.btnZv20P2.ImageAlign = OpenNETCF.Drawing.ContentAlignment.MiddleCenter;
			this.btnZv20P2.Location = new System.Drawing.Point(62, 80);
			this.btnZv20P2.Size = new System.Drawing.Size(39, 19);
			this.btnZv20P2.TransparentImage = false;
			this.btnZv20P2.Click += new System.EventHandler(this.btnZv20P2_Click);
			// card9
			this.card9.BorderColor = System.Drawing.Color.Peru;
			this.card9.ImageAlign = OpenNETCF.Drawing.ContentAlignment.MiddleCenter;
			this.card9.Location = new System.Drawing.Point(58, 16);
			this.card9.Size = new System.Drawing.Size(37, 59);
			this.card9.Visible = false;
			this.card9.Click += new System.EventHandler(this.Cards_Click);
			// btnMenu
			this.btnMenu.BorderStyle = System.Windows.Forms.BorderStyle.None;
			this.btnMenu.ImageAlign = OpenNETCF.Drawing.ContentAlignment.MiddleCenter;
			this.btnMenu.Location = new System.Drawing.Point(0, 307);
			this.btnMenu.Size = new System.Drawing.Size(43, 13);
			this.btnMenu.Click += new System.EventHandler(this.btnMenu_Click);
			// btnSettings
			this.btnSettings.BorderStyle = System.Windows.Forms.BorderStyle.None;
			this.btnSettings.ImageAlign = OpenNETCF.Drawing.ContentAlignment.MiddleCenter;
			this.btnSettings.Location = new System.Drawing.Point(43, 306);
			this.btnSettings.Size = new System.Drawing.Size(48, 14);
			this.btnSettings.Click += new System.EventHandler(this.btnSettings_Click);
			// btnSound
			this.btnSound.BorderStyle = System.Windows.Forms.BorderStyle.None;
			this.btnSound.ImageAlign = OpenNETCF.Drawing.ContentAlignment.MiddleCenter;
			this.btnSound.Location = new System.Drawing.Point(116, 304);
			this.btnSound.Size = new System.Drawing.Size(15, 16);
			this.btnSound.Click += new System.EventHandler(this.btnSound_Click);
			// btnBT
			this.btnBT.BorderStyle = System.Windows.Forms.BorderStyle.None;
			this.btnBT.ImageAlign = OpenNETCF.Drawing.ContentAlignment.MiddleCenter;
			this.btnBT.Location = new System.Drawing.Point(94, 304);
			this.btnBT.Size = new System.Drawing.Size(15, 16);
			this.btnBT.Click += new System.EventHandler(this.btnBT_Click);
			// Form1
			this.ClientSize = new System.Drawing.Size(240, 320);
			this.ControlBox = false;
			this.Controls.Add(this.btnBT);
			this.Controls.Add(this.btnMenu);
			this.Controls.Add(this.btnSound);
			this.Controls.Add(this.btnSettings);
			this.Controls.Add(this.card9);
			this.Controls.Add(this.btnZv20P2);
			this.Controls.Add(this.btnZv40P2);
			this.Controls.Add(this.card12);
			this.Controls.Add(this.btnTricksP1);
			this.Controls.Add(this.card5);
			this.Controls.Add(this.card1);
			this.Controls.Add(this.btnTricksP2);
			this.Controls.Add(this.btnReplaceP2);
			this.Controls.Add(this.btnOpenP2);
			this.Controls.Add(this.card10);
			this.Controls.Add(this.card8);
			this.Controls.Add(this.card11);
			this.Controls.Add(this.card7);
			this.Controls.Add(this.btnOpenP1);
			this.Controls.Add(this.card6);
			this.Controls.Add(this.card13);
			this.Controls.Add(this.btnZv40P1);
			this.Controls.Add(this.card3);
			this.Controls.Add(this.card14);
			this.Controls.Add(this.card2);
			this.Controls.Add(this.btnZv20P1);
			this.Controls.Add(this.card4);
			this.Controls.Add(this.btnReplaceP1);
			this.Controls.Add(this.picOrderP2);
			this.Controls.Add(this.picOrderP1);
			this.Controls.Add(this.picPoints2P1);
			this.Controls.Add(this.picPoints1P1);
			this.Controls.Add(this.picPoints1P2);
			this.Controls.Add(this.picPoints2P2);
			this.Controls.Add(this.picGlobal1P2);
			this.Controls.Add(this.picGlobal2P2);
			this.Controls.Add(this.picZvanje);
			this.Controls.Add(this.picGlobal1P1);
			this.Controls.Add(this.picGlobal2P1);
			this.WindowState = System.Windows.Forms.FormWindowState.Maximized;
			this.Load += new System.EventHandler(this.Form1_Load);
		}
        #endregion

        #region Load Form1, Hide, Show, Clear cards, ShowCardsBackground, ShowCards, OnPaint
        /// <summary>
        /// Tags are set here, not in the designer, and only for the hand slots. Slots 10–13 have
        /// their own click handlers.
        /// </summary>
        private void Form1_Load(object sender, System.EventArgs e)
        {
            FormBorderStyle = FormBorderStyle.None;
            WindowState = FormWindowState.Maximized;
            for (int i = 0; i < 10; i++) cards[i].Tag = i.ToString();
        }
        /// <summary>
        /// Covers start to end inclusive. With clear false the image stays, so a slot can be shown
        /// again unchanged, as game_TricksOpened relies on.
        /// </summary>
        private void HideAndClearCards (int start, int end, bool visible, bool clear)
        {
            for (int i = start; i < end + 1; i++)
            {
                if (clear) cards[i].BackgroundImage = null;
                cards[i].Visible = visible;
            }
        }
        /// <summary>
        /// The back image depends on whose side the slot is on. Slots 0–4 get the upright back and
        /// 5–9 the rotated one. Slot 13 follows the player on turn.
        /// </summary>
        private void ShowCardsBackground(int start, int end)
        {
            for (int i = start; i < end + 1; i++)
            {
                // Slots 10–12 get no new image here, yet they still get the pressed-image copy,
                // the border reset and visibility.
                if (i < 5) cards[i].BackgroundImage = Config.BackgroundImage;
                else if (i > 4 && i < 10) cards[i].BackgroundImage = Config.BackgroundRotatedImage;
                else if (i == 13)
                {
                    // The stock back at slot 13 faces the player on turn, which is why
                    // OrderIndicator refreshes it after each turn change.
                    if (game.Player1 == game.PlayerOnTurn) cards[i].BackgroundImage = Config.BackgroundImage;
                    else cards[i].BackgroundImage = Config.BackgroundRotatedImage;
                }
                // Copying the image into BackgroundImagePressed keeps the card looking the same
                // while tapped.
                cards[i].BackgroundImagePressed = cards[i].BackgroundImage;
                cards[i].BorderStyle = BorderStyle.None;
                cards[i].Visible = true;
            }
        }
        /// <summary>
        /// Loads a card face into a slot. The locked flag only matters for hand slots with
        /// Config.CardBorder set: red when locked, green otherwise.
        /// </summary>
        private void ShowCard (int card, string imagePath, bool visible, bool locked)
        {
            cards[card].BackgroundImage = Resources.GetImage (imagePath);
            cards[card].BackgroundImagePressed = cards[card].BackgroundImage;
            // Only hand slots 0–9 get a single border. game_StockClosed later uses that border to
            // tell face-up hand cards from backs.
            if (card < 10)
            {
                cards[card].BorderStyle = BorderStyle.FixedSingle;
                // With borders switched off, the colour is set back to the designer's Peru.
                if (Config.CardBorder) cards[card].BorderColor = locked ? Color.Red : Color.Green;
                else cards[card].BorderColor = Color.Peru;
            }
			cards[card].Visible = visible;
        }
        /// <summary>
        /// Paints the background and, once the stock is exhausted, draws the trump suit sign where
        /// the stock used to be. The sign goes inside the rectangle (103,140,34,41) that new games
        /// and deals invalidate to erase it.
        /// </summary>
        protected override void OnPaint(PaintEventArgs e)
        {
            e.Graphics.DrawImage(backgroundImage, 0, 0);
            if (game != null && game.StockG != null && game.StockG.Exhausted)
            {
                // Without a trump there is no sign, so the frame is left with just the background.
                if (game.TrumpG == null) return;
                System.Drawing.Imaging.ImageAttributes imageAttributes = new System.Drawing.Imaging.ImageAttributes();
                // Low and high key are the same colour, so only that exact colour from the sheet's
                // corner becomes transparent.
                imageAttributes.SetColorKey(signs.GetPixel(0, 0), signs.GetPixel(0, 0));
                // The first configured card path decides which row of signs is used. A path
                // beginning with "G" selects the first set, and any other path selects the second.
                bool germanSet = Config.CardPaths[0].StartsWith("G");
                // Each suit has its own source rectangle in the sheet and a destination rectangle
                // a pixel or two off (104,144).
                switch (game.TrumpG.CardSuit)
                {
                    case Suit.Herc:
                        if (germanSet) this.CreateGraphics().DrawImage(signs, new Rectangle(104, 144, 33, 33), 181, 27, 33, 33, GraphicsUnit.Pixel, imageAttributes);
                        else this.CreateGraphics().DrawImage(signs, new Rectangle(104, 144, 32, 32), 182, 123, 32, 32, GraphicsUnit.Pixel, imageAttributes);
                        break;
                    case Suit.Pik:
                        if (germanSet) this.CreateGraphics().DrawImage(signs, new Rectangle(104, 143, 33, 34), 14, 27, 33, 34, GraphicsUnit.Pixel, imageAttributes);
                        else this.CreateGraphics().DrawImage(signs, new Rectangle(104, 144, 33, 32), 14, 123, 33, 32, GraphicsUnit.Pixel, imageAttributes);
                        break;
                    case Suit.Tref:
                        if (germanSet) this.CreateGraphics().DrawImage(signs, new Rectangle(103, 143, 34, 35), 118, 3, 34, 35, GraphicsUnit.Pixel, imageAttributes);
                        else this.CreateGraphics().DrawImage(signs, new Rectangle(105, 144, 31, 32), 120, 93, 31, 32, GraphicsUnit.Pixel, imageAttributes);
                        break;
                    case Suit.Kara:
                        if (germanSet) this.CreateGraphics().DrawImage(signs, new Rectangle(104, 140, 32, 41), 72, 0, 32, 41, GraphicsUnit.Pixel, imageAttributes);
                        else this.CreateGraphics().DrawImage(signs, new Rectangle(105, 144, 31, 32), 72, 94, 31, 32, GraphicsUnit.Pixel, imageAttributes);
                        break;
                }
            }
        }
        #endregion

        #region Menu
        /// <summary>
        /// Slide-in step, enabled by btnMenu_Click.
        /// </summary>
        private void timer1_Tick(object sender, System.EventArgs e)
        {
            if (menu != null) MenuTick();
        }
        /// <summary>
        /// Moves the menu 15 px to the right per tick. From -187 it takes 12 ticks to reach -7,
        /// since -187 + 12×15 = -7, and then it snaps to 0 and stops. The equality test means any
        /// other start value would never stop.
        /// </summary>
        private void MenuTick()
        {
            if (menu.Left == -7)
            {
                this.timer1.Enabled = false;
                menu.Left = 0;
                menu.ShowAll();
                menu.BringToFront();
            }
            else
            {
                // BringToFront on every step keeps the menu above the game controls while it
                // moves.
                menu.Left += 15;
                menu.BringToFront();
            }
        }
        /// <summary>
        /// Slide-out step, enabled by btnMenu_Click.
        /// </summary>
        private void timer2_Tick(object sender, EventArgs e)
        {
            if (menu != null) MenuTick2();
        }
        /// <summary>
        /// Moves the menu 15 px to the left per tick until it has passed -180, then parks it at
        /// -187. From 0 that is 0 → -180 in 12 ticks, -195 on the 13th, and -187 on the 14th. -187
        /// is the value btnMenu_Click tests for.
        /// </summary>
        private void MenuTick2()
        {
            if (menu.Left < -180)
            {
                timer2.Enabled = false;
                menu.Left = -187;
            }
            else menu.Left -= 15;
        }
        #endregion

        #region Game Events

        /// <summary>
        /// Resets the screen for a fresh game: global scores, points, hands, table, call image and
        /// order marker. Then it attaches this form's handlers to game, so later game events reach
        /// the methods below.
        /// </summary>
        internal void game_NewGameStarted(Player p1, Player p2)
        {
            menu.HideMenu();
            // Erases the trump sign that OnPaint may have drawn in the last game.
            this.Invalidate(new Rectangle(103, 140, 34, 41));
            cards[13].BorderStyle = BorderStyle.None;
            GlobalP1(p1.GlobalPoints);
            GlobalP2(p2.GlobalPoints);
            if (game.GMode == Mode.HvsH)
            {
                picPoints1P1.Visible = false;
                picPoints2P1.Visible = false;
            }
            else
            {
                PointsP1(p1.PlayersTricks.TrickCount);
            }
            picPoints1P2.Visible = false;
            picPoints2P2.Visible = false;
            // All fourteen slots are hidden and emptied. game_GameDealed fills them again.
            HideAndClearCards(0, 13, false, true);
            picZvanje.Image = null;
            picZvanje.Visible = false;
            OrderIndicator();
            //smece
            HideAndClearCards(13, 13, false, true);
            // The handlers are cleared before the subscriptions below. That way the form's
            // handlers are the ones attached after each new game.
            game.ClearEventHandlers();
            game.CardsOpened += new PlayerEventArgs (this.game_CardsOpened);
            game.TricksOpened += new PlayerEventArgs (this.game_TricksOpened);
            game.TricksPositionChanged += new CardsEventArgs (this.game_TricksPositionChanged);
            game.Called20 += new PlayerEventArgs (this.game_Called20);
            game.Called40 += new PlayerEventArgs (this.game_Called40);
            game.TurnUpUsed += new PlayerEvent (this.game_TurnUpUsed);
            game.TableCleard += new GameEvent (this.game_TableCleard);
            game.StockClosed += new GameEvent (this.game_StockClosed);
            game.CardDrawed += new GameEventArgs (this.game_CardDrawed);
            game.CardThrowed += new CardsEventArgs (this.game_CardThorowed);
            game.StockExhausted += new GameEvent (this.game_StockExhausted);
            game.GameHandOver += new GameEvent (this.game_GameHandOver);
            game.GameOver += new GameEvent (this.game_GameOver);
        }
        /// <summary>
        /// Draws the freshly dealt hands, the stock back and the face-up trump, and refreshes the
        /// counters.
        /// </summary>
        internal void game_GameDealed(Player p1, Player p2)
        {
            sound.Play (sound.Deal);
            this.Invalidate(new Rectangle(103, 140, 34, 41));
            cards[13].BorderStyle = BorderStyle.None;
            // In HvsH both hands are backs, because both players share the device. Otherwise
            // Player1 sees their own cards face up.
            if (game.GMode == Mode.HvsH)
            {
                ShowCardsBackground(0, 9);
            }
            else
            {
                // Empty hand positions have a Path of "", and their slots keep whatever state the
                // earlier code left them in.
                ShowCardsBackground(5, 9);
                for (int i = 0; i < 5; i++)
                    if (p1.PlayersHand[i].Path != "")
                        ShowCard(i, p1.PlayersHand[i].Path, true, p1.PlayersHand[i].Locked);
            }
            // Slot 13 is the stock back. Slots 10–11, the table, are cleared, since no card has
            // been played yet.
            ShowCardsBackground(13, 13);
            HideAndClearCards(10, 11, false, true);
            OrderIndicator();
            if (game.GMode == Mode.HvsH)
            {
                picPoints1P1.Visible = false;
                picPoints2P1.Visible = false;
            }
            else
            {
                PointsP1(p1.PlayersTricks.TrickCount);
            }
            picPoints1P2.Visible = false;
            picPoints2P2.Visible = false;
            picZvanje.Image = null;
            picZvanje.Visible = false;
            CardsLeft();
            // Slot 12 shows the face-up card. Tapping it runs card13_Click, which closes the
            // stock.
            cards[12].BackgroundImage = Resources.GetImage (game.StockVisibleCard);
            cards[12].BackgroundImagePressed = cards[12].BackgroundImage;
            cards[12].Visible = true;
            //DEBUG
            _tempShowCompCards();
        }
        private void _tempShowCompCards()
        {
        }
        /// <summary>
        /// Reveals one player's hand. Each card is marked locked when the game says it cannot be
        /// thrown now or when it is locked in itself, so the border colour shows what is playable.
        /// </summary>
        private void game_CardsOpened (Player p)
        {
            // Player1 maps hand index i to slot i. Player2 maps hand index i to slot i + 5.
            if (game.Player1 == p)
            {
                for (int i = 0; i < 5; i++)
                    if (p.PlayersHand[i].Path != "")
                        ShowCard(i, p.PlayersHand[i].Path, true, !game.CanThrowCard(p, i) || p.PlayersHand[i].Locked);
                    else HideAndClearCards (i, i, false, true);
                PointsP1(p.PlayersTricks.TrickCount);
            }
            else
            {
				for (int i = 5; i < 10; i++)
					if (p.PlayersHand[i - 5].Path != "")
						ShowCard(i, p.PlayersHand[i - 5].Path, true, !game.CanThrowCard (p, i - 5) || p.PlayersHand[i - 5].Locked);
					else HideAndClearCards (i, i, false, true);
                PointsP2(p.PlayersTricks.TrickCount);
            }
        }
        /// <summary>
        /// Hides the first three hand slots without clearing them. Slots 3–4 or 8–9 are left for
        /// the two trick cards that game_TricksPositionChanged shows.
        /// </summary>
        private void game_TricksOpened(Player p)
        {
            if (game.Player1 == p)
            {
                // With clear false, reopening the hand can show these slots again with their
                // images.
                HideAndClearCards(0, 2, false, false);
                PointsP1(p.PlayersTricks.TrickCount);
            }
            else
            {
                HideAndClearCards(5, 7, false, false);
                PointsP2(p.PlayersTricks.TrickCount);
            }
        }
        /// <summary>
        /// cs[0] goes to the left trick slot and cs[1] to the right. Both are shown locked, because
        /// they display tricks and are not playable.
        /// </summary>
        private void game_TricksPositionChanged (Player p, Card[] cs)
        {
            if (game.Player1 == p)
            {
                //3, 4	//8,9
                ShowCard(3, cs[0].Path, true, true);
                ShowCard(4, cs[1].Path, true, true);
            }
            else
            {
                ShowCard(8, cs[0].Path, true, true);
                ShowCard(9, cs[1].Path, true, true);
            } 
        }
        /// <summary>
        /// Player1's controls work in every mode. Player2's, below, only in HvsH.
        /// </summary>
        private void btnOpenP1_Click(object sender, System.EventArgs e)
        {
            if (game != null) game.OpenCards(game.Player1);
        }
        private void btnOpenP2_Click(object sender, System.EventArgs e)
        {
            if (game != null && game.GMode == Mode.HvsH) game.OpenCards(game.Player2);
        }
        private void btnTricksP1_Click(object sender, System.EventArgs e)
        {
            if (game != null) game.OpenTricks(game.Player1);
        }
        private void btnTricksP2_Click(object sender, System.EventArgs e)
        {
            if (game != null && game.GMode == Mode.HvsH) game.OpenTricks(game.Player2);
        }
        /// <summary>
        /// Slots 3 and 4 (or 8 and 9) have two jobs. While that player's tricks are open they show
        /// two trick cards, so a tap pages back or forward through the tricks instead of throwing.
        /// Player2's slots are only playable in HvsH mode, where both hands are played on this
        /// device. Slot 7 maps to hand index 2.
        /// </summary>
        private void Cards_Click(object sender, System.EventArgs e)
        {
            OpenNETCF.Windows.Forms.ButtonEx btn = (OpenNETCF.Windows.Forms.ButtonEx)sender;
            // The Tag comes from Form1_Load, for example "3" → 3. Only slots 0–9 are wired to this
            // handler.
            int card = Convert.ToInt32 (btn.Tag);
			if (card < 5)
			{
				if (card == 3 || card == 4)
					if (game.Player1.PlayersTricks.Opened)
					{
						if (card == 3) game.PreviousTricks(game.Player1);
						else game.NextTricks(game.Player1);
						return;
					}
				game.ThrowCard(game.Player1, card);
			}
			else if (card > 4 && game.GMode == Mode.HvsH)
				{
					if (card == 8 || card == 9)
						if (game.Player2.PlayersTricks.Opened)
						{
							if (card == 8) game.PreviousTricks(game.Player2);
							else game.NextTricks(game.Player2);
							return;
						}
					game.ThrowCard(game.Player2, card - 5);
				}
        }
        /// <summary>
        /// Shows the 20 call, updates the caller's points and redraws the caller's hand with its
        /// locks. Player2's points and hand are only shown in HvsH.
        /// </summary>
        private void game_Called20 (Player p)
        {
            picZvanje.Image = Resources.GetImage (@"20");
            picZvanje.Visible = true;
            sound.Play (sound.Call20);
            if (p == game.Player1) PointsP1(p.PlayersTricks.TrickCount);
            else if (game.GMode == Mode.HvsH) PointsP2(p.PlayersTricks.TrickCount);
            // The ternary maps the hand index to Player1's slot i or Player2's slot i + 5.
            if (p == game.Player1 || game.GMode == Mode.HvsH)
                for (int i = 0; i < 5; i++)
                    if (p.PlayersHand[i].Path != "")
                        ShowCard(p == game.Player1 ? i : i + 5, p.PlayersHand[i].Path, true, p.PlayersHand[i].Locked);
        }
        private void game_Called40 (Player p)
        {
            picZvanje.Image = Resources.GetImage (@"40");
            picZvanje.Visible = true;
            sound.Play (sound.Call40);
            if (p == game.Player1) PointsP1(p.PlayersTricks.TrickCount);
            else if (game.GMode == Mode.HvsH) PointsP2(p.PlayersTricks.TrickCount);
            if (p == game.Player1 || game.GMode == Mode.HvsH)
                for (int i = 0; i < 5; i++)
                    if (p.PlayersHand[i].Path != "")
                        ShowCard(p == game.Player1 ? i : i + 5, p.PlayersHand[i].Path, true, p.PlayersHand[i].Locked);
        }
        /// <summary>
        /// Runs on the UI thread, either directly or through Invoke(remoteCall), and shows the last
        /// stored message.
        /// </summary>
        public void ShowMessageBox(object sender, EventArgs e)
        {
            info.ShowMess (message);
            BringToFront();
        }
		/// <summary>
		/// Shows Player1's global score in two digit boxes. A negative score shows as 0. A single
		/// digit uses only the right box at x 123, so 7 shows "7" there with the left box hidden,
		/// and 12 shows "1" and "2". Values of three or more digits match neither branch and leave
		/// the images unchanged.
		/// </summary>
		public void GlobalP1(int result)
		{
			if (result < 0) result = 0;
			string strResult = result.ToString ().Trim();
			// Each digit is loaded as its own image named by the digit character.
			if (strResult.Length == 2)
			{
				picGlobal1P1.Image = Resources.GetImage (strResult.Substring (0, 1));
				picGlobal2P1.Image = Resources.GetImage (strResult.Substring (1, 1));
				picGlobal1P1.Visible = true;
				picGlobal2P1.Visible = true;
			}
			else if (strResult.Length == 1)
			{
				picGlobal2P1.Image = Resources.GetImage (strResult);
				picGlobal1P1.Image = null;
				picGlobal2P1.Visible = true;
				picGlobal1P1.Visible = false;
			}
			picGlobal1P1.Refresh();
			picGlobal2P1.Refresh();
		}
		/// <summary>
		/// Same as GlobalP1 for Player2, but with images ending in "R" and the boxes swapped in
		/// position, so a single digit lands at x 114 for a reader at the top.
		/// </summary>
		public void GlobalP2(int result)
		{
			if (result < 0) result = 0;
			string strResult = result.ToString ().Trim();
			if (strResult.Length == 2)
			{
				// The "R" suffix picks the rotated digit image for the opposite side.
				picGlobal1P2.Image = Resources.GetImage (strResult.Substring (0, 1) + "R");
				picGlobal2P2.Image = Resources.GetImage (strResult.Substring (1, 1) + "R");
				picGlobal1P2.Visible = true;
				picGlobal2P2.Visible = true;
			}
			else if (strResult.Length == 1)
			{
				picGlobal2P2.Image = Resources.GetImage (strResult + "R");
				picGlobal1P2.Image = null;
				picGlobal2P2.Visible = true;
				picGlobal1P2.Visible = false;
			}
			picGlobal1P2.Refresh();
			picGlobal2P2.Refresh();
		}
		/// <summary>
		/// Player1's points use the upright digits at x 209 and 218. Player2's, below, use rotated
		/// digits at x 24 and 15.
		/// </summary>
		public void PointsP1(int result)
		{
			ShowPoints(picPoints1P1, picPoints2P1, result, "");
		}
		public void PointsP2(int result)
		{
			ShowPoints(picPoints1P2, picPoints2P2, result, "R");
		}
        /// <summary>
        /// Shows how many cards are left in the stock by reusing the point digit boxes. In HvsH
        /// mode the count goes to the side opposite the player on turn, in that side's orientation,
        /// and the boxes on the other side are hidden. Example: 12 with Player1 on turn puts "1" at
        /// x 15 and "2" at x 24.
        /// </summary>
        public void CardsLeft()
        {
            // Once the hand is over, the count is no longer shown, so the final points set by
            // game_GameHandOver stay in the boxes.
            if (game != null && !game.HandOver)
            {
                if (game.GMode == Mode.HvsH)
                {
                    if (game.Player1 == game.PlayerOnTurn)
                    {
                        ShowPoints(picPoints2P2, picPoints1P2, game.StockG.CardCount, "");
                        picPoints1P1.Visible = false;
                        picPoints2P1.Visible = false;
                    }
                    else
                    {
                        ShowPoints(picPoints2P1, picPoints1P1, game.StockG.CardCount, "R");
                        picPoints1P2.Visible = false;
                        picPoints2P2.Visible = false;
                    }
                }
                else ShowPoints(picPoints2P2, picPoints1P2, game.StockG.CardCount, "");
            }
        }
        /// <summary>
        /// n1 takes the tens digit and n2 the units. A single digit shows only in n2. Values above
        /// 99 are capped, so 150 shows as "99".
        /// </summary>
        private void ShowPoints(PictureBox n1, PictureBox n2, int result, string rotate)
        {
            
            if (result > 99) result = 99;
            string strResult = result.ToString ().Trim();
            if (strResult.Length == 2)
            {
                n1.Image = Resources.GetImage(strResult.Substring(0, 1) + rotate);
                n2.Image = Resources.GetImage(strResult.Substring(1, 1) + rotate);
                n2.Visible = true;
                n1.Visible = true;
            }
            else if (strResult.Length == 1)
            {
                n2.Image = Resources.GetImage(strResult + rotate);
                n1.Image = null;
                n2.Visible = true;
                n1.Visible = false;
            }
            n1.Refresh();
            n2.Refresh();
        }
        private void btnReplaceP1_Click(object sender, System.EventArgs e)
        {
            if (game != null) game.ReplaceTrump(game.Player1);
        }
        /// <summary>
        /// Call20 is made only when no non-empty card in Player1's hand is locked. The check on
        /// hand index 0 stops the loop from running before a hand exists.
        /// </summary>
        private void btnZv20P1_Click(object sender, System.EventArgs e)
        {
            if (game != null && game.Player1.PlayersHand[0] != null)
            {
                // Set when any non-empty card is locked, which blocks the call.
                bool ok = false;
                for (int i = 0; i < 5; i++)
                    if (game.Player1.PlayersHand[i].Path != "" &&  game.Player1.PlayersHand[i].Locked)
                    {
                        ok = true;
                        break;
                    }
                if (!ok) game.Call20(game.Player1);
            }
        }
        /// <summary>
        /// Unlike the 20 call, this goes to the game without a local lock check.
        /// </summary>
        private void btnZv40P1_Click(object sender, System.EventArgs e)
        {
            if (game != null) game.Call40(game.Player1);
        }

		private void btnReplaceP2_Click(object sender, System.EventArgs e)
		{
			if (game != null && game.GMode == Mode.HvsH) game.ReplaceTrump(game.Player2);
		}

		/// <summary>
		/// Player2's controls act only in HvsH mode. In the other modes the opponent is not played
		/// from this screen.
		/// </summary>
		private void btnZv20P2_Click(object sender, System.EventArgs e)
		{
			if (game != null && game.GMode == Mode.HvsH)
			{
				bool ok = false;
				for (int i = 0; i < 5; i++)
					if (game.Player2.PlayersHand[i].Path != "" &&  game.Player2.PlayersHand[i].Locked)
					{
						ok = true;
						break;
					}
				if (!ok) game.Call20(game.Player2);
			}
		}

		private void btnZv40P2_Click(object sender, System.EventArgs e)
		{
			if (game != null && game.GMode == Mode.HvsH) game.Call40(game.Player2);
		}
        /// <summary>
        /// After the trump exchange, the face-up card changes, so slot 12 is reloaded. The hand is
        /// reopened so locked and playable borders are recomputed. Outside HvsH mode this happens
        /// only when Player1 is on turn, so the opponent's hand stays hidden.
        /// </summary>
        private void game_TurnUpUsed()
        {
            cards[12].BackgroundImage = Resources.GetImage (game.StockVisibleCard);
            cards[12].BackgroundImagePressed = cards[12].BackgroundImage;
            if (game.GMode == Mode.HvsH || game.Player1 == game.PlayerOnTurn) game.OpenCards(game.PlayerOnTurn);
        }
        private void Table_Click(object sender, System.EventArgs e)
        {
            if (game != null) game.ClearTable();
        }
        /// <summary>
        /// Outside HvsH mode, Player1's hand is redrawn only once the stock is closed or exhausted,
        /// so the borders reflect the restrictions that now apply.
        /// </summary>
        private void game_TableCleard()
        {
            // Empties the two table slots and removes the call image once a trick is taken.
            HideAndClearCards (10, 11, false, true);
            picZvanje.Visible = false;
            // Player1's hand is only redrawn here once the stock is closed or exhausted.
            if (game.GMode != Mode.HvsH)
                if (game.StockG.Closed || game.StockG.Exhausted)
                {
                    for (int i = 0; i < 5; i++)
                        if (game.Player1.PlayersHand[i].Path != "")
                            ShowCard(i, game.Player1.PlayersHand[i].Path, true, game.Player1.PlayersHand[i].Locked);
                }
            // The stock count drops after the tricks taken, so the digits are updated after each
            // clear.
            CardsLeft();
            //DEBUG
            _tempShowCompCards();
        }
        /// <summary>
        /// Outside HvsH mode only Player1, on their own turn, may close the stock by tapping it.
        /// </summary>
        private void card13_Click(object sender, System.EventArgs e)
        {
            if (game == null || (game.GMode != Mode.HvsH && game.PlayerOnTurn == game.Player2)) return;
            game.CloseStock(game.PlayerOnTurn);
        }
        /// <summary>
        /// Hides the face-up slot 12 and shows the trump face up in the stock slot 13 with a
        /// border. It then redraws the hand on turn so its borders match the closed-stock rules.
        /// </summary>
        private void game_StockClosed()
        {
            // With clear true the slot is emptied, so any later display of slot 12 has to reload
            // its image.
            HideAndClearCards (12, 12, false, true);
            // Slot 13 is not a hand slot, so ShowCard leaves its border alone. The next line sets
            // it.
            ShowCard (13, game.StockVisibleCard, true, true);
            cards[13].BorderStyle = BorderStyle.FixedSingle;
            // Only slots that are face up, and so carry a FixedSingle border from ShowCard, are
            // redrawn. Backs from ShowCardsBackground have no border and stay hidden.
            if (Config.CardBorder)
            {
                if (game.PlayerOnTurn == game.Player1)
                {
                    for (int i = 0; i < 5; i++)
                        if (game.Player1.PlayersHand[i].Path != "" && cards[i].BorderStyle == BorderStyle.FixedSingle)
                            ShowCard(i, game.Player1.PlayersHand[i].Path, true, game.Player1.PlayersHand[i].Locked);
                }
                else
                {
                    for (int i = 0; i < 5; i++)
                        if (game.Player2.PlayersHand[i].Path != "" && cards[i + 5].BorderStyle == BorderStyle.FixedSingle)
                            ShowCard(i + 5, game.Player2.PlayersHand[i].Path, true, game.Player2.PlayersHand[i].Locked);
                }
            }
        }
        /// <summary>
        /// Tapping the stock back asks the game to draw. Whether that is allowed is up to
        /// Game.Draw.
        /// </summary>
        private void card14_Click(object sender, System.EventArgs e)
        {
            if (game != null) game.Draw();
        }
        /// <summary>
        /// In HvsH mode both hands are face-down backs. Otherwise Player1's hand is shown face up
        /// and only the opponent's is hidden.
        /// </summary>
        private void game_CardDrawed (Player p1, Player p2)
        {
            if (game.GMode == Mode.HvsH)
            {
                ShowCardsBackground(0, 9);
            }
            else
            {
                ShowCardsBackground(5, 9);
                for (int i = 0; i < 5; i++)
                    if (p1.PlayersHand[i].Path != "")
                        ShowCard(i, p1.PlayersHand[i].Path, true, p1.PlayersHand[i].Locked);
            }
            CardsLeft();
            _tempShowCompCards();
        }
        /// <summary>
        /// The cards parameter hides the form's cards field inside this method. Here cards[0] and
        /// cards[1] are the thrown table cards, while ShowCard and HideAndClearCards still use the
        /// slot array.
        /// </summary>
        private void game_CardThorowed (Player p, Card[] cards)
        {
            // After Player1 throws in HvsH, their hand turns back to backs so Player2 cannot see
            // it. Outside HvsH, Player1's remaining cards are shown but all marked locked.
            if (game.Player1 == p)
            {
                for (int i = 0; i < 5; i++)
                    if (p.PlayersHand[i].Path != "")
			            if (game.GMode == Mode.HvsH) ShowCardsBackground(i, i);
                        else ShowCard(i, p.PlayersHand[i].Path, true, true);
                    else HideAndClearCards(i, i, false, true);
                // In HvsH Player1's point digits are hidden after a throw, so the next player does
                // not see them.
                if (game.GMode == Mode.HvsH)
                {
                    picPoints1P1.Visible = false;
                    picPoints2P1.Visible = false;
                }
            }
            else
            {
                for (int i = 0; i < 5; i++)
                {
                    if (p.PlayersHand[i].Path != "")
                        ShowCardsBackground(i + 5, i + 5);
                    else HideAndClearCards(i + 5, i + 5, false, true);
                    // Outside HvsH mode, Player1's cards are redrawn after each opponent throw.
                    // They are marked locked (red border) whenever the table already has a second
                    // card.
                    if (game.GMode != Mode.HvsH)
                        if (game.Player1.PlayersHand[i].Path != "")
                            ShowCard(i, game.Player1.PlayersHand[i].Path, true, game.TableG.SecondCard.Path != "" || game.Player1.PlayersHand[i].Locked);
                        else HideAndClearCards(i, i, false, true);
                }
                picPoints1P2.Visible = false;
                picPoints2P2.Visible = false;
            }
            // Outside HvsH, Player1's points are shown after every throw. In HvsH they stay hidden
            // here.
            if (game.GMode != Mode.HvsH) PointsP1(game.Player1.PlayersTricks.TrickCount);
            // The first table card goes to slot 10. The second goes to slot 11 only when its Path
            // is not empty, meaning both players have played.
            ShowCard(10, cards[0].Path, true, true);
            if (cards[1].Path != "") ShowCard(11, cards[1].Path, true, true);
            // The turn may have passed, so the order marker and the side the stock back faces are
            // refreshed.
            OrderIndicator();
            CardsLeft();
            sound.Play (sound.Throw);
            //DEBUG
            _tempShowCompCards();
        }
        /// <summary>
        /// The stock and the face-up card both disappear. OnPaint then shows the trump only as a
        /// suit sign.
        /// </summary>
        private void game_StockExhausted()
        {
            HideAndClearCards (12, 13, false, true);
        }
        /// <summary>
        /// At the end of a hand both hands are revealed face up, and both players' points and
        /// global scores are shown.
        /// </summary>
        private void game_GameHandOver()
        {
            sound.Play (sound.HandOver);
            // Player2's cards show at slots i + 5 even outside HvsH, because the hand is finished.
            for (int i = 0; i < 5; i++)
            {
				if (game.Player1.PlayersHand[i].Path != "")
					ShowCard(i, game.Player1.PlayersHand[i].Path, true, game.Player1.PlayersHand[i].Locked);
				else HideAndClearCards(i, i, false, true);
				if (game.Player2.PlayersHand[i].Path != "")
					ShowCard(i + 5, game.Player2.PlayersHand[i].Path, true, game.Player2.PlayersHand[i].Locked);
				else HideAndClearCards(i + 5, i + 5, false, true);            
            }
            PointsP1(game.Player1.PlayersTricks.TrickCount);
            PointsP2(game.Player2.PlayersTricks.TrickCount);
            GlobalP1(game.Player1.GlobalPoints);
            GlobalP2(game.Player2.GlobalPoints);
            // The marker goes to the player who is not PlayerStarts for this hand.
            if (game.PlayerStarts == game.Player1)
            {
                picOrderP1.Visible = false;
                picOrderP2.Visible = true;
            }            
            else
            {
                picOrderP2.Visible = false;
                picOrderP1.Visible = true;
            }
        }
        private void game_GameOver()
        {
        }
        /// <summary>
        /// Shows the marker on the side of the player on turn. While the stock is still open it
        /// redraws slot 13, because that back's orientation follows the player on turn.
        /// </summary>
        private void OrderIndicator()
        {
            if (game.Player1 == game.PlayerOnTurn)
            {
                picOrderP1.Visible = true;
                picOrderP2.Visible = false;
            }
            else
            {
                picOrderP1.Visible = false;
                picOrderP2.Visible = true;
            }
            // A closed stock shows the face-up trump in slot 13 and an exhausted one shows
            // nothing, so neither is replaced by a back.
            if (game != null && game.StockG != null && !game.StockG.Exhausted && !game.StockG.Closed) ShowCardsBackground(13, 13);
        }

        /// <summary>
        /// Only face-down slots get the new back. Player1's hand is face down only in HvsH mode,
        /// while Player2's hand is always face down. The stock back is swapped only while both slot
        /// 12 and slot 13 are visible, which means the stock is still open.
        /// </summary>
        private void Config_CardBackChanged(string oldBack)
        {
            // The new back images are cached in Config first, because ShowCardsBackground reads
            // them from there.
            Config.BackgroundImage = Resources.GetImage (Config.BackgroundPath);
            Config.BackgroundRotatedImage = Resources.GetRotatedImage (Config.BackgroundPath);
            // Before any hand exists there are no backs on screen to replace.
            if (game == null || game.Player1.PlayersHand[0] == null) return;
            if (cards[12].Visible && cards[13].Visible) ShowCardsBackground(13, 13);
            Bitmap oldBackground = Resources.GetImage (oldBack);
            if (game.GMode == Mode.HvsH)
            {
                for (int i = 0; i < 5; i++)
                    if (game.Player1.PlayersHand[i].Path != "")
                        ShowCardsBackground(i, i);
            }
            for (int i = 0; i < 5; i++)
                if (game.Player2.PlayersHand[i].Path != "")
                    ShowCardsBackground(i + 5, i + 5);
        }
        #endregion

        #region Main Menu Click events
        internal void Exit()
        {
            Application.Exit();
        }
        /// <summary>
        /// Stores the message and shows it on the UI thread. When called from another thread,
        /// Invoke blocks the caller until ShowMessageBox has run.
        /// </summary>
        internal void game_IncomingMessage (string mess)
        {
            message = mess;
            if (currThread != System.Threading.Thread.CurrentThread) this.Invoke (remoteCall);
            else ShowMessageBox (null, null);
        }
        /// <summary>
        /// Config messages take the same path as game messages.
        /// </summary>
        private void Config_Message (string message)
        {
            game_IncomingMessage (message);
        }
        /// <summary>
        /// A menu parked at -187 or not yet created slides in. Any other position slides out.
        /// </summary>
        private void btnMenu_Click(object sender, System.EventArgs e)
        {
            if (menu == null || menu.Left == -187)
            {
                // The menu is created on demand. The constructor already makes one, so this only
                // runs if menu has been set to null.
                if (menu == null)
                {
                    menu = new MainMenu(this);
                    menu.Show();
                }
                menu.BringToFront();
                //Slidein
                timer1.Enabled = true;
                sound.Play (sound.Sliding);
            }
            else
            {
                //Slideout
                timer2.Enabled = true;
                // Stopping timer1 here stops a slide-in in progress, so the two timers do not push
                // the menu in opposite directions.
                timer1.Enabled = false;
                sound.Play (sound.Sliding);
            }
        }

        /// <summary>
        /// Shows the settings form and acts on how it was closed. The result is read right after
        /// PrikaziFormu returns.
        /// </summary>
        private void btnSettings_Click(object sender, System.EventArgs e)
        {
            //Settings
            sound.Play (sound.Click);
            if (sett == null)
            {
                sett = new Settings(this);
                sett.PrikaziFormu();
            }
            else sett.PrikaziFormu();
            // OK re-reads the saved configuration, and Yes, No and Retry each show a registration
            // message. Any other result does nothing.
            if (sett.DialogResult == DialogResult.OK) Config.ReadFromFile();
            else if (sett.DialogResult == DialogResult.Yes) info.ShowMess ("Game registered! Thank you for buying this game!");
            else if (sett.DialogResult == DialogResult.No) info.ShowMess ("This is unregistered version!");
            else if (sett.DialogResult == DialogResult.Retry) info.ShowMess ("Invalid registration code!");
        }
        /// <summary>
        /// Connect is only called in HvsHBT mode. The button does nothing in the other modes.
        /// </summary>
        private void btnBT_Click(object sender, System.EventArgs e)
        {
            if (game != null && game.GMode == Mode.HvsHBT) game.Connect();
        }
        /// <summary>
        /// Names are copied only once the players exist. Before that there is no game to update.
        /// </summary>
        private void Config_PlayerNameChanged()
        {
            if (game != null && game.Player1 != null)
            {
                game.Player1.Name = Config.P1name;
                game.Player2.Name = Config.P2name;
            }
        }
        /// <summary>
        /// Returns "" when the IOCTL fails. Otherwise the offsets read from the buffer header
        /// locate an id block and a serial block. The id block is formatted as
        /// XXXXXXXX-XXXX-XXXX-XXXX-, and then two hex digits are appended per serial byte, so a
        /// 3-byte serial adds 6 characters.
        /// </summary>
        public static string GetDeviceID()
        {
            // define byte array to pass into IOCTL call
            byte[] outBuff = new byte[256];

            // get the size of the buffer
            int outBuffSize = outBuff.Length;

            // create variable to hold returned size
            int bytesReturned = 0;

            // make the IOCTL call (0x01010054 is the IOCTL code for the device id)
            if (!KernelIoControl(0x01010054, IntPtr.Zero, 0, outBuff, outBuffSize, ref bytesReturned))
                return "";

            // calculate beginning offset of chip and device ids
            int idStart = BitConverter.ToInt32(outBuff, 4);

            // calculate the offset to the Byte[] that holds the serial number
            int deviceIDoffset = BitConverter.ToInt32(outBuff, 12);

            // calculate the length of the serial number
            int deviceIDsize = BitConverter.ToInt32(outBuff, 16);

            // create a string builder to hold the device id
            StringBuilder deviceId = new StringBuilder();

            // append the start of the id so we get the long form of the serial number
			deviceId.Append(string.Format("{0:X8}-{1:X4}-{2:X4}-{3:X4}-", BitConverter.ToInt32(outBuff, idStart), BitConverter.ToInt16(outBuff, idStart + 4), BitConverter.ToInt16(outBuff, idStart + 6), BitConverter.ToInt16(outBuff, idStart + 8)));

            // loop through the remaining byte array and append it to the device id string
            for (int i = deviceIDoffset; i < deviceIDoffset + deviceIDsize; i++)
                deviceId.Append(string.Format("{0:X2}", outBuff[i]));

            // return the string
            return deviceId.ToString();
        }
        /// <summary>
        /// Sounds.On is static, so the toggle affects every Sounds instance, and the button image
        /// follows the new state.
        /// </summary>
        private void btnSound_Click(object sender, System.EventArgs e)
        {
            Sounds.On = !Sounds.On;
            if (Sounds.On)
            {
                this.btnSound.BackgroundImage = Resources.GetImage (@"soundOn");
                this.btnSound.BackgroundImagePressed = Resources.GetImage (@"SoundOn");
            }
            else
            {
                this.btnSound.BackgroundImage = Resources.GetImage (@"soundOff");
                this.btnSound.BackgroundImagePressed = Resources.GetImage (@"soundOff");
            }
        }
        /// <summary>
        /// Attached in the constructor to several buttons as a second Click handler, so each tap
        /// also plays the click sound.
        /// </summary>
        private void Button_Click(object sender, System.EventArgs e)
        {
            sound.Play (sound.Click);
        }
        #endregion
    }
}
