/*
 * Password entry form with two modes, chosen by the constructor flag. In registration mode, a
 * matching pair of entries becomes a CMD_REGISTER_USER command. That command is stored in
 * Network.cmd and the Register state is posted to SH, after which the login form is shown again.
 * In user-password mode, the password goes straight out over SH.tcp as CMD_SET_USER_PASSWORD, and
 * the form returns to ShGui.pDrawFrm. Closing the form leads back to the same form that the mode
 * would return to.
 */
using System;
using SanktrumControls;
using WinAPI;
using Sanktrum.Shared;

namespace Sanktrum
{
	/// <summary>
	/// Summary description for _regFrm.
	/// </summary>
	public class _regFrm : System.Windows.Forms.Form
	{
		private System.Windows.Forms.Label label1;
		private System.Windows.Forms.PictureBox pictureBox1;	
		private System.Windows.Forms.TextBox textBox1;
		private BitmapButton closeBtn;
		private BitmapButton regBtn;
		public System.Windows.Forms.TextBox textP1;
		public System.Windows.Forms.TextBox textP2;
		/// <summary>
		/// Set once by the constructor. It chooses the title, help text, button image and which
		/// form is shown when this one closes.
		/// </summary>
		private bool IsRegistration;


		public _regFrm(bool init)
		{
			InitializeComponent();
			IsRegistration=init;

			if(IsRegistration)
			{
				label1.Text="Registration";
				textBox1.Text="\r\nATTENTION !!!\r\nPLEASE READ CAREFULLY.\r\nPlease, type in your new password twice, then press the Registration button below to confirm it and  receive your new account number. Please remember, there is no way to retrieve your password back if your forgot or lost it.\r\nDO NOT TRUST YOUR PASSWORD TO ANYONE ELSE!\r\nTo provide access to your empire by other people please use USERPASSWORD feature. See F.A.Q. on site for details.";
				regBtn.Image=new System.Drawing.Bitmap(GetType().Module.Assembly.GetManifestResourceStream("SanktrumNET.pics.register.gif"));
			}
			else
			{
				label1.Text="User password";
				textBox1.Text="\r\nATTENTION !!!\r\nPLEASE READ CAREFULLY.\r\nPlease, type in your new user password for this party twice, then press the Confirm button below to set it.\r\nYOU MAY GIVE THIS ONLY USER PASSWORD TO YOUR ALLIES.";
				regBtn.Image=new System.Drawing.Bitmap(GetType().Module.Assembly.GetManifestResourceStream("SanktrumNET.pics.confirm.gif"));
			}
		}

		
		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			base.Dispose(disposing);
		}

		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(_regFrm));
			this.regBtn = new SanktrumControls.BitmapButton();
			this.textP1 = new System.Windows.Forms.TextBox();
			this.textP2 = new System.Windows.Forms.TextBox();
			this.label1 = new System.Windows.Forms.Label();
			this.pictureBox1 = new System.Windows.Forms.PictureBox();
			this.textBox1 = new System.Windows.Forms.TextBox();
			this.closeBtn = new SanktrumControls.BitmapButton();
			// 
			// regBtn
			// 
			this.regBtn.Down = false;
			this.regBtn.Location = new System.Drawing.Point(72, 192);
			this.regBtn.Size = new System.Drawing.Size(104, 17);
			this.regBtn.Text = "bitmapButton1";
			this.regBtn.Click += new System.EventHandler(this.regBtn_Click);
			// 
			// textP1
			// 
			this.textP1.BackColor = System.Drawing.Color.FromArgb(((System.Byte)(245)), ((System.Byte)(234)), ((System.Byte)(195)));
			this.textP1.Font = new System.Drawing.Font("Verdana", 7F, System.Drawing.FontStyle.Regular);
			this.textP1.Location = new System.Drawing.Point(40, 144);
			this.textP1.MaxLength = 8;
			this.textP1.PasswordChar = '*';
			this.textP1.Size = new System.Drawing.Size(164, 19);
			this.textP1.Text = "password";
			this.textP1.WordWrap = false;
			this.textP1.LostFocus += new System.EventHandler(this.text_LostFocus);
			this.textP1.GotFocus += new System.EventHandler(this.text_GotFocus);
			// 
			// textP2
			// 
			this.textP2.BackColor = System.Drawing.Color.FromArgb(((System.Byte)(245)), ((System.Byte)(234)), ((System.Byte)(195)));
			this.textP2.Font = new System.Drawing.Font("Verdana", 7F, System.Drawing.FontStyle.Regular);
			this.textP2.Location = new System.Drawing.Point(40, 168);
			this.textP2.MaxLength = 8;
			this.textP2.PasswordChar = '*';
			this.textP2.Size = new System.Drawing.Size(164, 19);
			this.textP2.Text = "passwor=";
			this.textP2.WordWrap = false;
			this.textP2.LostFocus += new System.EventHandler(this.text_LostFocus);
			this.textP2.GotFocus += new System.EventHandler(this.text_GotFocus);
			// 
			// label1
			// 
			this.label1.Font = new System.Drawing.Font("Verdana", 8F, System.Drawing.FontStyle.Bold);
			this.label1.Location = new System.Drawing.Point(64, 6);
			this.label1.Size = new System.Drawing.Size(112, 14);
			this.label1.Text = "Registration";
			this.label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
			// 
			// pictureBox1
			// 
			this.pictureBox1.Size = new System.Drawing.Size(240, 320);
			// 
			// textBox1
			// 
			this.textBox1.BackColor = System.Drawing.Color.FromArgb(((System.Byte)(245)), ((System.Byte)(234)), ((System.Byte)(195)));
			this.textBox1.Font = new System.Drawing.Font("Verdana", 7F, System.Drawing.FontStyle.Bold);
			this.textBox1.Location = new System.Drawing.Point(16, 32);
			this.textBox1.Multiline = true;
			this.textBox1.ReadOnly = true;
			this.textBox1.ScrollBars = System.Windows.Forms.ScrollBars.Vertical;
			this.textBox1.Size = new System.Drawing.Size(208, 104);
			this.textBox1.Text = "";
			this.textBox1.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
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
			// _regFrm
			// 
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None;
			this.ClientSize = new System.Drawing.Size(240, 320);
			this.ControlBox = false;
			this.Controls.Add(this.closeBtn);
			this.Controls.Add(this.textBox1);
			this.Controls.Add(this.label1);
			this.Controls.Add(this.textP2);
			this.Controls.Add(this.textP1);
			this.Controls.Add(this.regBtn);
			this.Controls.Add(this.pictureBox1);
			this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Text = "Sanktrum.NET";
			this.Closing += new System.ComponentModel.CancelEventHandler(this._regFrm_Closing);
			this.Load += new System.EventHandler(this._regFrm_Load);

		}
		#endregion

		private void _regFrm_Load(object sender, System.EventArgs e)
		{
			// The form is maximized to fill the screen, and the background image is read from an
			// embedded resource.
			this.WindowState = System.Windows.Forms.FormWindowState.Maximized;

			pictureBox1.Image=new System.Drawing.Bitmap(GetType().Module.Assembly.GetManifestResourceStream("SanktrumNET.pics.mainback.gif"));
		}
		
		private void text_GotFocus(object sender, System.EventArgs e)
		{
			// Each text box shows the soft input panel while it has focus and hides it again when
			// focus leaves.
			API.SipShowIM(API.SIPF_FLAG.SIPF_ON);
		}

		private void text_LostFocus(object sender, System.EventArgs e)
		{
			API.SipShowIM(API.SIPF_FLAG.SIPF_OFF);
		}

		private void closeBtn_Click(object sender, System.EventArgs e)
		{
			// In registration mode the form returns to the login form; otherwise it returns to
			// pDrawFrm.
			if(IsRegistration)ShGui.pLoginFrm.Show();
			else ShGui.pDrawFrm.Show();

			this.Hide();		
		}

		private void regBtn_Click(object sender, System.EventArgs e)
		{
			// This is a plain string comparison, so two empty entries pass. The designer's initial
			// texts, "password" and "passwor=", differ, so both boxes must be edited before this
			// check succeeds.
			if(textP1.Text!=textP2.Text)
			{	
				SH.Error("Password not match!");
				return;
			}

			if(IsRegistration)
			{
				// The command is only built here and left in Network.cmd with its payload
				// attached. This method does not send it; it posts SH.State.Register instead.
				Network.cmd=new TCP.CTCPCmd(TCP.TCP_CMD.CMD_REGISTER_USER);
				TransmitTypes.RegisterNew RUN=new TransmitTypes.RegisterNew();			
				RUN.sz_password=textP1.Text;
				// The typed password is also kept in ShGui.Tmp_String.
				ShGui.Tmp_String=textP1.Text;
				RUN.sz_id_ide=SH.DeviceID;
				
				Network.cmd.Attach(RUN.ToData());

				SH.Post(SH.State.Register);
				ShGui.pLoginFrm.Show();
				this.Hide();
			}
			else
			{

				TCP.CTCPCmd cmd=new TCP.CTCPCmd(TCP.TCP_CMD.CMD_SET_USER_PASSWORD);
				// The payload is the password in the system default encoding followed by one zero
				// byte. MaxLength limits the password to 8 characters.
				cmd.Attach(System.Text.Encoding.Default.GetBytes(textP1.Text+(char)0));
				SH.tcp.Send(cmd);
				ShGui.pDrawFrm.Show();
				Hide();
			}
			
		}

		private void _regFrm_Closing(object sender, System.ComponentModel.CancelEventArgs e)
		{
			// Resets the wait cursor to the default when the form closes.
			System.Windows.Forms.Cursor.Current=System.Windows.Forms.Cursors.Default;
		}

	}
}
