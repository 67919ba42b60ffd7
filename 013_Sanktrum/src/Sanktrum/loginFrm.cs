/*
 * Runs the login and game-list screen, the program entry point, and the dispatcher that reacts to
 * posted SH.State messages. Main fills the shared SH and ShGui state, creates the forms and the
 * TCP session, and runs this form. The Connect, Join and Close buttons and both timers post states
 * through SH.Post, and ProcessMessage handles each Msg by its State. On those states it starts the
 * network thread, lists the parties, sends a join request, switches between forms, and tears the
 * session down on QuitNetwork. ShowPartyDesc renders the party at SH.PartiesIndex into labels and
 * a composited bitmap, and the arrow buttons page through SH.Parties.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using Sanktrum.Shared;
using System.Threading;
using Sanktrum.TCP;
using WinAPI;
using Sanktrum.TransmitTypes;


namespace Sanktrum
{
	public class loginFrm : System.Windows.Forms.Form
	{

		public TextBox			textIP;
		public TextBox			textPass;
		public TextBox			textUIN;
		public Label			lblGames;

		public PictureBox		bmpDN;
		public Label			lblSchedule;
		public Label			lblGameName;
		public SanktrumControls.BitmapButton	btnRegister;
		public SanktrumControls.BitmapButton	btnConnect;
		public SanktrumControls.BitmapButton	btnJoin;
		public SanktrumControls.BitmapButton	btnR;
		public SanktrumControls.BitmapButton	btnL;
		public SanktrumControls.BitmapButton	btnMore;
		public PictureBox pictureBox;


		/// <summary>
		/// Once AuthSuccess enables it, timerPing sends a ping every 20000 ms. badTimer is started
		/// by ConnectPrepare and stopped here only by QuitNetwork; if it fires after 80000 ms it
		/// posts a timeout disconnect.
		/// </summary>
		public System.Windows.Forms.Timer timerPing;
		public System.Windows.Forms.Timer badTimer;
		private SanktrumControls.BitmapButton closeBtn;

		public MsgWindow msgwindow;

		/// <summary>
		/// Holds the most recently started network thread, whether Logon or Register started it.
		/// </summary>
		private Thread th;

		public loginFrm()
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();

			// Built after InitializeComponent, with this form as its argument.
			msgwindow= new MsgWindow(this);

			this.textIP.BackColor =
				Color.FromArgb(245, 234, 195);
			this.textUIN.BackColor =
				Color.FromArgb(245, 234, 195);
			this.textPass.BackColor =
				Color.FromArgb(245, 234, 195);
			this.lblGameName.BackColor =
				Color.FromArgb(255, 255, 255);
			this.lblGames.BackColor =
				Color.FromArgb(255, 255, 255);
			this.lblSchedule.BackColor =
				Color.FromArgb(255, 255, 255);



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
			System.Resources.ResourceManager resources = new 
				System.Resources.ResourceManager(typeof(loginFrm));
			this.pictureBox = new System.Windows.Forms.PictureBox();
			this.textIP = new System.Windows.Forms.TextBox();
			this.textUIN = new System.Windows.Forms.TextBox();
			this.textPass = new System.Windows.Forms.TextBox();
			this.lblGames = new System.Windows.Forms.Label();
			this.bmpDN = new System.Windows.Forms.PictureBox();
			this.lblGameName = new System.Windows.Forms.Label();
			this.lblSchedule = new System.Windows.Forms.Label();
			this.btnRegister = new SanktrumControls.BitmapButton();
			this.btnConnect = new SanktrumControls.BitmapButton();
			this.btnJoin = new SanktrumControls.BitmapButton();
			this.btnR = new SanktrumControls.BitmapButton();
			this.btnL = new SanktrumControls.BitmapButton();
			this.btnMore = new SanktrumControls.BitmapButton();
			this.timerPing = new System.Windows.Forms.Timer();
			this.badTimer = new System.Windows.Forms.Timer();
			this.closeBtn = new SanktrumControls.BitmapButton();
			// 
			// pictureBox
			// 
			this.pictureBox.Image = ((System.Drawing.Image)(resources.GetObject("pictureBox.Image")));
			this.pictureBox.Size = new System.Drawing.Size(240, 320);
			// 
			// textIP
			// 
			this.textIP.Font = new System.Drawing.Font("Verdana", 7F, System.Drawing.FontStyle.Regular);
			this.textIP.Location = new System.Drawing.Point(126, 81);
			this.textIP.MaxLength = 1000;
			this.textIP.Size = new System.Drawing.Size(106, 19);
			this.textIP.Text = "game-server.example";
			this.textIP.LostFocus += new System.EventHandler(this.text_LostFocus);
			this.textIP.GotFocus += new System.EventHandler(this.text_GotFocus);
			// 
			// textUIN
			// 
			this.textUIN.Font = new System.Drawing.Font("Verdana", 7F, System.Drawing.FontStyle.Regular);
			this.textUIN.Location = new System.Drawing.Point(126, 101);
			this.textUIN.MaxLength = 20;
			this.textUIN.Size = new System.Drawing.Size(106, 19);
			this.textUIN.Text = "UIN";
			this.textUIN.LostFocus += new System.EventHandler(this.text_LostFocus);
			this.textUIN.GotFocus += new System.EventHandler(this.text_GotFocus);
			// 
			// textPass
			// 
			this.textPass.Font = new System.Drawing.Font("Verdana", 7F, System.Drawing.FontStyle.Regular);
			this.textPass.Location = new System.Drawing.Point(126, 121);
			this.textPass.MaxLength = 20;
			this.textPass.PasswordChar = '*';
			this.textPass.Size = new System.Drawing.Size(106, 19);
			this.textPass.Text = "textBox3";
			this.textPass.LostFocus += new System.EventHandler(this.text_LostFocus);
			this.textPass.GotFocus += new System.EventHandler(this.text_GotFocus);
			// 
			// lblGames
			// 
			this.lblGames.Font = new System.Drawing.Font("Verdana", 7F, System.Drawing.FontStyle.Regular);
			this.lblGames.Location = new System.Drawing.Point(50, 293);
			this.lblGames.Size = new System.Drawing.Size(34, 10);
			this.lblGames.Text = "10/10";
			this.lblGames.TextAlign = System.Drawing.ContentAlignment.TopCenter;
			this.lblGames.Visible = false;
			// 
			// bmpDN
			// 
			this.bmpDN.Location = new System.Drawing.Point(9, 187);
			this.bmpDN.Size = new System.Drawing.Size(205, 98);
			this.bmpDN.Visible = false;
			// 
			// lblGameName
			// 
			this.lblGameName.Font = new System.Drawing.Font("Verdana", 7F, System.Drawing.FontStyle.Bold | System.Drawing.FontStyle.Italic);
			this.lblGameName.Location = new System.Drawing.Point(11, 188);
			this.lblGameName.Size = new System.Drawing.Size(202, 12);
			this.lblGameName.Text = "Земля Обетованная 2";
			this.lblGameName.Visible = false;
			// 
			// lblSchedule
			// 
			this.lblSchedule.Font = new System.Drawing.Font("Verdana", 6F, System.Drawing.FontStyle.Regular);
			this.lblSchedule.Location = new System.Drawing.Point(109, 233);
			this.lblSchedule.Size = new System.Drawing.Size(98, 10);
			this.lblSchedule.Text = "800:600:59:456:34";
			this.lblSchedule.TextAlign = System.Drawing.ContentAlignment.TopCenter;
			this.lblSchedule.Visible = false;
			// 
			// btnRegister
			// 
			this.btnRegister.Down = false;
			this.btnRegister.Image = ((System.Drawing.Image)(resources.GetObject("btnRegister.Image")));
			this.btnRegister.Location = new System.Drawing.Point(17, 145);
			this.btnRegister.Size = new System.Drawing.Size(104, 17);
			this.btnRegister.Click += new System.EventHandler(this.btnRegister_Click);
			// 
			// btnConnect
			// 
			this.btnConnect.Down = false;
			this.btnConnect.Image = ((System.Drawing.Image)(resources.GetObject("btnConnect.Image")));
			this.btnConnect.Location = new System.Drawing.Point(127, 145);
			this.btnConnect.Size = new System.Drawing.Size(104, 17);
			this.btnConnect.Text = "btnConnect";
			this.btnConnect.Click += new System.EventHandler(this.btnConnect_Click);
			// 
			// btnJoin
			// 
			this.btnJoin.Down = false;
			this.btnJoin.Enabled = false;
			this.btnJoin.Image = ((System.Drawing.Image)(resources.GetObject("btnJoin.Image")));
			this.btnJoin.Location = new System.Drawing.Point(126, 290);
			this.btnJoin.Size = new System.Drawing.Size(104, 17);
			this.btnJoin.Text = "bitmapButton1";
			this.btnJoin.Click += new System.EventHandler(this.btnJoin_Click);
			// 
			// btnR
			// 
			this.btnR.Down = false;
			this.btnR.Enabled = false;
			this.btnR.Image = ((System.Drawing.Image)(resources.GetObject("btnR.Image")));
			this.btnR.Location = new System.Drawing.Point(87, 290);
			this.btnR.Size = new System.Drawing.Size(35, 17);
			this.btnR.Text = "bitmapButton1";
			this.btnR.Click += new System.EventHandler(this.btnR_Click);
			// 
			// btnL
			// 
			this.btnL.Down = false;
			this.btnL.Enabled = false;
			this.btnL.Image = ((System.Drawing.Image)(resources.GetObject("btnL.Image")));
			this.btnL.Location = new System.Drawing.Point(11, 290);
			this.btnL.Size = new System.Drawing.Size(35, 17);
			this.btnL.Text = "bitmapButton1";
			this.btnL.Click += new System.EventHandler(this.btnL_Click);
			// 
			// btnMore
			// 
			this.btnMore.Down = false;
			this.btnMore.Enabled = false;
			this.btnMore.Image = ((System.Drawing.Image)(resources.GetObject("btnMore.Image")));
			this.btnMore.Location = new System.Drawing.Point(215, 180);
			this.btnMore.Size = new System.Drawing.Size(17, 104);
			this.btnMore.Visible = false;
			// 
			// timerPing
			// 
			this.timerPing.Interval = 20000;
			this.timerPing.Tick += new System.EventHandler(this.timer_Tick);
			// 
			// badTimer
			// 
			this.badTimer.Interval = 80000;
			this.badTimer.Tick += new System.EventHandler(this.badTimer_Tick);
			// 
			// closeBtn
			// 
			this.closeBtn.Down = false;
			this.closeBtn.Image = ((System.Drawing.Image)(resources.GetObject("closeBtn.Image")));
			this.closeBtn.Location = new System.Drawing.Point(221, 3);
			this.closeBtn.Size = new System.Drawing.Size(16, 16);
			this.closeBtn.Text = "bitmapButton1";
			this.closeBtn.Click += new System.EventHandler(this.closeBtn_Click);
			// 
			// loginFrm
			// 
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None;
			this.ClientSize = new System.Drawing.Size(240, 320);
			this.ControlBox = false;
			this.Controls.Add(this.closeBtn);
			this.Controls.Add(this.btnMore);
			this.Controls.Add(this.btnL);
			this.Controls.Add(this.btnR);
			this.Controls.Add(this.btnJoin);
			this.Controls.Add(this.btnConnect);
			this.Controls.Add(this.btnRegister);
			this.Controls.Add(this.lblSchedule);
			this.Controls.Add(this.lblGameName);
			this.Controls.Add(this.bmpDN);
			this.Controls.Add(this.lblGames);
			this.Controls.Add(this.textIP);
			this.Controls.Add(this.textUIN);
			this.Controls.Add(this.textPass);
			this.Controls.Add(this.pictureBox);
			this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Text = "Sanktrum.NET";
			this.Load += new System.EventHandler(this.loginFrm_Load);

		}
		#endregion

		/// <summary>
		/// The main entry point for the application.
		/// </summary>
		static void Main()
		{
			// The shared state every thread reads: its lock, the games list, the program's folder, personal
			// data, unit descriptions, and the logged-out state in which the first replies are handled.
			SH.L			= new Mutex();
			SH.Parties		= new System.Collections.ArrayList();
			SH.Path			= System.IO.Path.GetDirectoryName(typeof(loginFrm).Assembly.Location);
			SH.PD			= new PersonalData();
			SH.UnitDesc		= new string[17];
			SH.RState		= SH.RunState.Logged;
			// Each form is created once here; later states only show and hide these instances.
			ShGui.pLoginFrm	= new Sanktrum.loginFrm();
			ShGui.pDrawFrm	= new Sanktrum.drawFrm();
			ShGui.pBuildFrm	= new Sanktrum.buildFrm();
			ShGui.pMinimapFrm = new Sanktrum.minimapFrm();

			// Settings are restored before the TCP session exists and before the message loop
			// starts.
			Sanktrum.Shared.SH.RestoreSettings();
			Sanktrum.Shared.SH.tcp			= new CTCPSession();
			// Blocks until the login form closes, so closing this form ends the program.
			Application.Run(ShGui.pLoginFrm);




		}

		private void loginFrm_Load(object sender, System.EventArgs e)
		{
			this.WindowState = FormWindowState.Maximized;
		}


		/// <summary>
		/// Toggles on the session state: if not Online it posts Logon. If Online it posts Logoff,
		/// which in turn posts ExitParty, and then QuitNetwork.
		/// </summary>
		private void btnConnect_Click(object sender, System.EventArgs e)
		{
			if(SH.tcp.State != CTCPSession.TCP_STATE.Online)	SH.Post(SH.State.Logon);
			else
			{
				SH.Post(SH.State.Logoff);
				SH.Post(SH.State.QuitNetwork);
			}
		}

		private void timer_Tick(object sender, System.EventArgs e)
		{
			SH.tcp.Send(new CTCPCmd(TCP.TCP_CMD.CMD_PING));
		}

		private void ShowPartyDesc()
		{
			// With an empty list, the else branch hides every party control and disables
			// navigation.
			if(SH.Parties.Count>0)
			{
				PartyDescription pd = (PartyDescription)SH.Parties[SH.PartiesIndex];

				bmpDN.Visible	= false;
				btnL.Enabled	= true;
				// The arrows are bounded by the index: with three parties at index 2, btnR is
				// disabled and lblGames reads "3/3".
				if(SH.PartiesIndex==0)
					btnL.Enabled	= false;
				btnR.Enabled	= true;
				if(SH.PartiesIndex==SH.Parties.Count-1)
					btnR.Enabled	= false;
				btnJoin.Enabled	= true;
				btnMore.Visible	= true;
				lblSchedule.Visible	= true;
				lblGames.Visible	= true;
				lblGameName.Visible	= true;
				lblGameName.Text= pd.sz_game_name;
				lblGames.Text	= ((SH.PartiesIndex+1).ToString()+"/"+SH.Parties.Count.ToString());
				// Joins five party fields with colons; size 800x600, 59 minutes, 456 castles and
				// 34 left give "800:600:59:456:34".
				lblSchedule.Text= pd.size_x.ToString()+":"+pd.size_y.ToString()+":"+pd.Minutes.ToString()+":"+pd.castles.ToString()+":"+pd.castles_left.ToString();

				// Starts each time from the embedded day/night picture, so icons and marks from a
				// previous party never carry over.
				Bitmap		bmp	= new Bitmap(base.GetType().Module.Assembly.GetManifestResourceStream("SanktrumNET.pics.daynight.gif"));
				Graphics	gfx	= Graphics.FromImage(bmp);
				// Flag icons are drawn right to left at y=16, starting at x=175 and stepping 28
				// px. With only AccessList and Teams set they land at 175 and 147.
				int			HintPos = 175;
				if(pd[PartyDescription.PD.AccessList]!=0)
				{
					Bitmap	img = new Bitmap(base.GetType().Module.Assembly.GetManifestResourceStream("SanktrumNET.pics.pd_access_list.gif"));
					gfx.DrawImage(img,HintPos,16);
					HintPos-=28;
				}
				if(pd[PartyDescription.PD.Scoreless]!=0)
				{
					Bitmap	img = new Bitmap(base.GetType().Module.Assembly.GetManifestResourceStream("SanktrumNET.pics.pd_scoreless.gif"));
					gfx.DrawImage(img,HintPos,16);
					HintPos-=28;
				}
				if(pd[PartyDescription.PD.Nipple]!=0)
				{
					Bitmap	img = new Bitmap(base.GetType().Module.Assembly.GetManifestResourceStream("SanktrumNET.pics.pd_nipple.gif"));
					gfx.DrawImage(img,HintPos,16);
					HintPos-=28;
				}
				if(pd[PartyDescription.PD.Frozen]!=0)
				{
					Bitmap	img = new Bitmap(base.GetType().Module.Assembly.GetManifestResourceStream("SanktrumNET.pics.pd_frozen.gif"));
					gfx.DrawImage(img,HintPos,16);
					HintPos-=28;
				}
				if(pd[PartyDescription.PD.Teams]!=0)
				{
					Bitmap	img = new Bitmap(base.GetType().Module.Assembly.GetManifestResourceStream("SanktrumNET.pics.pd_teams.gif"));
					gfx.DrawImage(img,HintPos,16);
					HintPos-=28;
				}
				if(pd[PartyDescription.PD.NoRandom]!=0)
				{
					Bitmap	img = new Bitmap(base.GetType().Module.Assembly.GetManifestResourceStream("SanktrumNET.pics.pd_no_random.gif"));
					gfx.DrawImage(img,HintPos,16);
					HintPos-=28;
				}
				if(pd[PartyDescription.PD.Artefacts]!=0)
				{
					Bitmap	img = new Bitmap(base.GetType().Module.Assembly.GetManifestResourceStream("SanktrumNET.pics.pd_artefacts.gif"));
					gfx.DrawImage(img,HintPos,16);
					HintPos-=28;
				}
				if(pd[PartyDescription.PD.AI]!=0)
				{
					Bitmap	img = new Bitmap(base.GetType().Module.Assembly.GetManifestResourceStream("SanktrumNET.pics.pd_ai.gif"));
					gfx.DrawImage(img,HintPos,16);
					HintPos-=28;
				}
				if(pd[PartyDescription.PD.Money]!=0)
				{
					Bitmap	img = new Bitmap(base.GetType().Module.Assembly.GetManifestResourceStream("SanktrumNET.pics.pd_money.gif"));
					gfx.DrawImage(img,HintPos,16);
					HintPos-=28;
				}
				if(pd[PartyDescription.PD.Experience]!=0)
				{
					Bitmap	img = new Bitmap(base.GetType().Module.Assembly.GetManifestResourceStream("SanktrumNET.pics.pd_exp.gif"));
					gfx.DrawImage(img,HintPos,16);
					HintPos-=28;
				}
				if(pd[PartyDescription.PD.Eternal]!=0)
				{
					Bitmap	img = new Bitmap(base.GetType().Module.Assembly.GetManifestResourceStream("SanktrumNET.pics.pd_eternal.gif"));
					gfx.DrawImage(img,HintPos,16);
					HintPos-=28;
				}
				if(pd[PartyDescription.PD.Quorum]!=0)
				{
					string img_name;
					// Quorum values 25, 50, 75 and 100 pick their own icon; any other nonzero
					// value falls back to the 25 icon.
					switch(pd[PartyDescription.PD.Quorum])
					{
						case 25:	img_name	= "pd_quorum_25.gif";	break;
						case 50:	img_name	= "pd_quorum_50.gif";	break;
						case 75:	img_name	= "pd_quorum_75.gif";	break;
						case 100:	img_name	= "pd_quorum_100.gif";	break;
						default:	img_name	= "pd_quorum_25.gif";	break;
					}
					Bitmap	img = new Bitmap(base.GetType().Module.Assembly.GetManifestResourceStream("SanktrumNET.pics."+img_name));
					gfx.DrawImage(img,HintPos,16);
					HintPos-=28;
				}
				if(pd[PartyDescription.PD.OnlyOne]!=0)
				{
					Bitmap	img = new Bitmap(base.GetType().Module.Assembly.GetManifestResourceStream("SanktrumNET.pics.pd_only_one.gif"));
					gfx.DrawImage(img,HintPos,16);
					HintPos-=28;
				}

				// Marks the active hours as 24 cells in two rows of 12, 17 px apart, from (6,86);
				// the second row restarts at x=6, y=94. Hour 13 lands at (23,94).
				int x,y,yt,j;

				x	= 6;
				y	= 86;
				for(j=0;j<24;j++)
				{
					if(j==12)
					{
						y+=8;
						x=6;
					}
					if(pd.Hours[j]!=0)
					{
						ShGui.Fill(bmp,x,y,Color.FromArgb(255,0,0));
					}
					x+=17;
				}

				// Marks the active days as seven cells on y=42, from x=10 and 27 px apart, so day
				// 3 lands at x=91.
				x	= 10;
				yt	= 42;
				for(j=0;j<7;j++)
				{
					if(pd.Days[j]!=0)
					{
						ShGui.Fill(bmp,x,yt,Color.FromArgb(255,0,0));
					}
					x+=27;
				}
				bmpDN.Image	= bmp;
				bmpDN.Visible	= true;
			}
			else
			{
				bmpDN.Visible	= false;
				btnL.Enabled	= false;
				btnR.Enabled	= false;
				btnJoin.Enabled	= false;
				btnMore.Visible	= false;
				lblSchedule.Visible	= false;
				lblGames.Visible	= false;
				lblGameName.Visible	= false;
			}
		}


		private void btnRegister_Click(object sender, System.EventArgs e)
		{
			// Opens the registration form with true as its argument and hides the login form.
			_regFrm inst	= new _regFrm(true);
			inst.Show();
			this.Hide();
		}

		private void badTimer_Tick(object sender, System.EventArgs e)
		{
			SH.Post(SH.State.DisconnectAsterik, "Connection timeout...");
		}
	
		public void text_GotFocus(object sender, System.EventArgs e)
		{
			// The soft input panel is shown while any of the three text boxes has focus and hidden
			// when it leaves.
			API.SipShowIM(API.SIPF_FLAG.SIPF_ON);
		}

		public void text_LostFocus(object sender, System.EventArgs e)
		{
			API.SipShowIM(API.SIPF_FLAG.SIPF_OFF);
		}

		/// <summary>
		/// Locks the inputs, sets the wait cursor and starts the connection timeout. DoEvents lets
		/// the form repaint before the network thread is launched.
		/// </summary>
		private void ConnectPrepare()
		{
			this.btnRegister.Enabled	= false;
			this.btnConnect.Enabled		= false;

			this.textUIN.Enabled=false;
			this.textIP.Enabled=false;
			this.textPass.Enabled=false;

			Cursor.Current	= Cursors.WaitCursor;
			this.Invalidate();

			badTimer.Enabled			= true;

			Application.DoEvents();

		}

		public void ProcessMessage(Msg m)
		{
			switch(m.State)
			{
				case SH.State.Logon:
				{
					ConnectPrepare();
					// Logon and Register run the same code here; the form passes nothing to the
					// thread telling it which one was requested.
					th = new Thread(new ThreadStart(Network.DoNetwork));
					th.Start();
					break;
				}			

				case SH.State.JoinFailed:
				{
					// Returns to the login view and restores the arrows from the current index, as
					// ShowPartyDesc does.
					this.Show();
					ShGui.pDrawFrm.Hide();
					this.btnJoin.Enabled	= true;
					this.btnL.Enabled		= SH.PartiesIndex > 0;
					this.btnR.Enabled		= SH.PartiesIndex < SH.Parties.Count-1;
					break;
				}

				case SH.State.BuildMenu:
				{
					ShGui.pBuildFrm.textCastleName.Enabled=true;
					ShGui.pBuildFrm.Show();
					ShGui.pDrawFrm.Hide();
					break;
				}

				case SH.State.RedrawOnlyScreen://just redraw screen without parsing to control redraw
				{
					// Invalidates only if the cell lies within the view anchored at SH.LT, 11
					// columns by 14 rows inclusive. With LT=(100,50), (110,63) redraws and
					// (111,63) does not.
					if(	m.Param1 >= SH.LT.X && m.Param1 <= (SH.LT.X+10)
						&& m.Param2 >= SH.LT.Y && m.Param2 <= (SH.LT.Y+13))
					ShGui.pDrawFrm.Invalidate();
					break;
				}

				case SH.State.Redraw:
				{
					// Skips the repaint while the network is stopped, the draw form is hidden, or
					// its wait or log panel covers it.
					if(	SH.Flag		== SH.Flags.NetworkStopped	||
						ShGui.pDrawFrm.Visible==false					||
						ShGui.pDrawFrm.panelWait.Visible==true		||
						ShGui.pDrawFrm.panelLog.Visible==true			)
					{
					}
					else
					{
						ShGui.pDrawFrm.Invalidate();
					}
					break;
				}

				case SH.State.CenterMapTo:
				{
					// Scrolls so the point sits at the map's centre, clamped to the scrollbar
					// range. With Param1=30 and a map 64 wide, 30-32 = -2, which is clamped up to
					// Minimum.
					ShGui.pMinimapFrm.scrH.Value = Math.Max(ShGui.pMinimapFrm.scrH.Minimum, Math.Min(ShGui.pMinimapFrm.scrH.Maximum, (int)m.Param1 - ShGui.pMinimapFrm.map.Width/2));
					ShGui.pMinimapFrm.scrV.Value = Math.Max(ShGui.pMinimapFrm.scrV.Minimum, Math.Min(ShGui.pMinimapFrm.scrV.Maximum, (int)m.Param2 - ShGui.pMinimapFrm.map.Height/2));
					break;
				}

				case SH.State.JoinGame:
				{
					// Join is disabled first. Only a player new to the map is asked to confirm,
					// twice if the party costs money, and declining re-enables Join and returns
					// without sending anything.
					this.btnJoin.Enabled = false;

					AuthorizeInfo ai = new AuthorizeInfo();

					PartyDescription pd	= (PartyDescription)SH.Parties[SH.PartiesIndex];

					if(pd.player_exists==0)
					{
						if(MessageBox.Show("You are new on this map. Are you sure to join new game?"
							,"Attention", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) != DialogResult.Yes)
						{
							this.btnJoin.Enabled = true;
							return;
						}

						if(pd[PartyDescription.PD.Money]!=0)
						{
							if(MessageBox.Show("THIS PARTY REQUIRING PAYMENT OF "+pd.GetMoney().ToString()+" SANKTUARIES , DO YOU WISH TO CONTINUE?"
									,"Attention", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) != DialogResult.Yes)
							{
								this.btnJoin.Enabled = true;
								return;
							}
						}
					}

					this.btnL.Enabled		= false;
					this.btnR.Enabled		= false;
					ShGui.pDrawFrm.panelWait.Visible = true;

					// SH.Party is set before the login command leaves. The command carries the
					// UIN, the device id and the party id.
					SH.Party				= pd;
					CTCPCmd c				= new CTCPCmd(TCP_CMD.CMD_LOGIN);
					ai.id					= SH.UIN;
					ai.sz_id_ide			= SH.DeviceID;
					ai.id_game				= pd.id;
					c.Attach(               ai.ToData());
					SH.tcp.Send				(c);
					break;
				}
				case SH.State.CastleName:
				{
					if(ShGui.pBuildFrm.Visible==true)
					{
						// Trim with a one-element char array strips '\0' characters from both
						// ends. Any exception is swallowed.
						try{ShGui.pBuildFrm.textCastleName.Text	= m.Message.Trim(new char[1]);}catch{}
					}
					break;
				}

				case SH.State.PrepareClient:
				{
					ShGui.pDrawFrm.EraseScreen();
					ShGui.pDrawFrm.Show();
					this.Hide();
					// Casting through UInt16 keeps the low 16 bits, so 0x10005 becomes 5.
					SH.Post(SH.State.StartClient,"",(UInt32)((UInt16)m.Param1),(UInt32)((UInt16)m.Param2));
					break;
				}

				case SH.State.StartClient:
				{
					SH.PlaySound("intro.wav");
					// The game is initialised before the selection is set, and the view is centred
					// before the army sync and map requests are sent.
					SH.InitGame();

					SH.SEL_X		= (UInt16)m.Param1;
					SH.SEL_Y		= (UInt16)m.Param2;
					SH.CenterTo		(SH.SEL_X, SH.SEL_Y);
					SH.tcp.Post		  (new CTCPCmd(TCP_CMD.CMD_ARMY_SYNC));
					SH.SendMapRequest (SH.MapRequest(SH.SEL_X, SH.SEL_Y));
					break;
				}

				case SH.State.ClientStarts:
				{ 
					// Hides the wait panel and enables the game controls, except the ability
					// button and the AI menu.
					ShGui.pDrawFrm.panelWait.Visible		= false;
					ShGui.pDrawFrm.btnHide.Enabled			= true;
					ShGui.pDrawFrm.btnSentry.Enabled		= true;
					ShGui.pDrawFrm.btnSLeft.Enabled			= true;
					ShGui.pDrawFrm.btnSRight.Enabled		= true;
					ShGui.pDrawFrm.btnAbility.Enabled		= false;
					ShGui.pDrawFrm.btnMsg.Enabled			= true;
					ShGui.pDrawFrm.btnMiniMap.Enabled		= true;
					ShGui.pDrawFrm.btnOptions.Enabled		= true;
					ShGui.pDrawFrm.mu_ai.Enabled			= false;
					ShGui.pDrawFrm.mu_test_combat.Checked	= false;
					break;
				}

				case SH.State.Register:
				{
					ConnectPrepare();
					th = new Thread(new ThreadStart(Network.DoNetwork));
					th.Start();
					break;
				}

				case SH.State.PrivateMessage:
				{
					// A newline separates messages only when text is already present. Nothing
					// happens if the message form is not open.
					if(ShGui.pMsgFrm!=null) ShGui.pMsgFrm.textB1.Text = ShGui.pMsgFrm.textB1.Text
						+ ( ((ShGui.pMsgFrm.textB1.Text.Length>0)?"\r\n":"") + m.Message);
					break;
				}

				case SH.State.RegistrationSuccessfull:
				{
					Cursor.Current	= Cursors.Default;
					// Marks the network for abort, fills in the new UIN from Param1 and the
					// password from ShGui.Tmp_String, then posts QuitNetwork.
					SH.Flag			= SH.Flags.NetworkToAbort;					
					SH.Message		(m.Message);

					this.textUIN.Text	= m.Param1.ToString();
					this.textPass.Text	= ShGui.Tmp_String;

					SH.Post			(SH.State.QuitNetwork);					
					break;
				}

				case SH.State.ExitParty:
				{
					// DestroyGame runs under the shared lock because other threads read the game
					// state.
					lock(SH.L)
					{
						SH.DestroyGame();
					}
					SH.tcp.Send		(new CTCPCmd(TCP_CMD.CMD_LOGOFF));
					this.Show		();
					ShGui.pDrawFrm.Hide	();
					ShGui.pBuildFrm.Hide();
					ShGui.pMinimapFrm.Hide();
					if(ShGui.pMsgFrm!=null) {ShGui.pMsgFrm.Close();ShGui.pMsgFrm=null;}
					ShGui.pDrawFrm.DisableControls();
					this.btnJoin.Enabled	= false;
					this.btnL.Enabled		= false;
					this.btnR.Enabled		= false;
					// The arrows and Join were disabled just above; ShowPartyDesc enables them
					// again from the list, or leaves them disabled when it is empty.
					ShowPartyDesc();
					break;
				}

				case SH.State.Logoff:
				{
					SH.Post(SH.State.ExitParty);
					break;
				}

				case SH.State.AuthSuccess:
				{
					// The typed UIN is saved, pinging starts, and the Connect button is drawn
					// pressed to show the online state.
					SH.LastUsedUIN		= textUIN.Text;
					SH.SaveSettings		();
					ShGui.pLoginFrm.timerPing.Enabled=true;
					Cursor.Current		= Cursors.Default;
					ShGui.pLoginFrm.btnConnect.Enabled	= true;
					ShGui.pLoginFrm.btnConnect.Down     = true;
					break;
				}

				case SH.State.GamesDesc:
				{
					// Each new games list starts at its first party.
					SH.PartiesIndex		= 0;
					ShowPartyDesc		();
					break;
				}

				case SH.State.MinimapStart:
				{
					// A minimap that is already built skips straight to MinimapEnd. Otherwise the
					// button is disabled and the wait panel shown while StartBuild runs.
					if(	ShGui.pMinimapFrm.MapReady==true)
					{
						SH.Post			(SH.State.MinimapEnd);
						break;
					}
					ShGui.pDrawFrm.btnMiniMap.Enabled = false;
					ShGui.pDrawFrm.panelWait.Visible		= true;
					ShGui.pMinimapFrm.StartBuild();
					break;
				}

				case SH.State.MinimapEnd:
				{
					ShGui.pDrawFrm.btnMiniMap.Enabled = true;
					ShGui.pDrawFrm.panelWait.Visible		= false;
					ShGui.pMinimapFrm.Draw();
					ShGui.pMinimapFrm.Show();
					ShGui.pDrawFrm.Hide();
					break;
				}

				case SH.State.Asterik:
				{
					SH.Message		(m.Message);
					break;
				}


				case SH.State.FillLog:
				{
					ShGui.FillLog		();
					break;
				}

				case SH.State.DisconnectAsterik:
				case SH.State.FakeDisconnectAsterik:
				{
					// Shows the error, then posts ExitParty and QuitNetwork in that order.
					this.Show();
					Cursor.Current	= Cursors.Default;
					SH.Error		(m.Message);
					SH.Post			(SH.State.ExitParty);
					SH.Post			(SH.State.QuitNetwork);
					break;
				}

				case SH.State.QuitNetwork:
				{					
					try
					{
						this.btnJoin.Enabled	= false;
						this.btnL.Enabled		= false;
						this.btnR.Enabled		= false;
					}
					catch {};
					// The flag makes teardown run once: later QuitNetwork posts only disable the
					// navigation buttons.
					if(SH.Flag != SH.Flags.NetworkStopped)
					{
						SH.Flag			= SH.Flags.NetworkStopped;
						SH.RState		= SH.RunState.Logged;
						this.Show		();
						ShGui.pDrawFrm.Hide	();
						ShGui.pBuildFrm.Hide();
						ShGui.pDrawFrm.DisableControls();
						Cursor.Current	= Cursors.Default;
						this.btnConnect.Enabled	= true;
						this.btnConnect.Down    = false;
						this.btnRegister.Enabled=true;
						timerPing.Enabled		= false;
						badTimer.Enabled		= false;
						this.textIP.Enabled		= true;
						this.textPass.Enabled	= true;
						this.textUIN.Enabled	= true;
						SH.tcp.Disconnect		();
						// Clearing the list before ShowPartyDesc makes it hide the party panel.
						SH.Parties.Clear		();
						SH.Artefacts.Clear		();
						ShowPartyDesc			();					
					}
					break;
				}

				case SH.State.CloseApplication:
				{
					this.Close	();
					Application.Exit();
					break;
				}
			}
		}


		private void btnR_Click(object sender, System.EventArgs e)
		{
			// The index stays in range only because ShowPartyDesc disables btnR at the last index
			// and btnL at index 0.
			SH.PartiesIndex++;
			ShowPartyDesc();
		}

		private void btnL_Click(object sender, System.EventArgs e)
		{
			SH.PartiesIndex--;
			ShowPartyDesc();
		}

		private void closeBtn_Click(object sender, System.EventArgs e)
		{
			// QuitNetwork is posted before CloseApplication, so the session is torn down before
			// the form closes.
			SH.Post(SH.State.QuitNetwork);
			SH.Post(SH.State.CloseApplication);
		}

		private void btnJoin_Click(object sender, System.EventArgs e)
		{
			SH.Post(SH.State.JoinGame);
		}
	}
}
