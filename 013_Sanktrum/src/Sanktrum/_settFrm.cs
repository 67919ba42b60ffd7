/*
 * Form for editing the player's nickname and personal data. When it loads, the fields are filled
 * from SH.PD and SH.PlayerName, and name editing is enabled only for names that start with
 * "Player". The name button stores the new name in SH.PlayerNewName and sends it as
 * CMD_CHANGE_OWNER_NAME. The data button copies the fields into SH.PD, saves it, and sends
 * PD.ToData() as CMD_PERSONAL_INFO2. Every exit path shows pDrawFrm and hides this form.
 */
using System;
using SanktrumControls;
using WinAPI;
using Sanktrum.Shared;

namespace Sanktrum
{
	/// <summary>
	/// Summary description for _settFrm.
	/// </summary>
	public class _settFrm : System.Windows.Forms.Form
	{
		private System.Windows.Forms.Label label1;
		private System.Windows.Forms.PictureBox pictureBox1;
		private BitmapButton closeBtn;
		private System.Windows.Forms.Label label2;
		private BitmapButton btnData;
		private System.Windows.Forms.Label label4;
		private System.Windows.Forms.Label label3;
		private System.Windows.Forms.Label label5;
		private System.Windows.Forms.Label label6;
		private System.Windows.Forms.Label label7;
		private System.Windows.Forms.Label label8;
		public System.Windows.Forms.TextBox textFN;
		public System.Windows.Forms.TextBox textSN;
		public System.Windows.Forms.TextBox textHomePage;
		public System.Windows.Forms.TextBox textCity;
		public System.Windows.Forms.TextBox textICQ;
		public System.Windows.Forms.TextBox textEMail;
		/// <summary>
		/// Its Click event is wired to regBtn_Click.
		/// </summary>
		private BitmapButton btnName;
		public System.Windows.Forms.TextBox textName;



		public _settFrm()
		{
			InitializeComponent();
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
			System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(_settFrm));
			this.btnName = new SanktrumControls.BitmapButton();
			this.textName = new System.Windows.Forms.TextBox();
			this.label1 = new System.Windows.Forms.Label();
			this.pictureBox1 = new System.Windows.Forms.PictureBox();
			this.closeBtn = new SanktrumControls.BitmapButton();
			this.label2 = new System.Windows.Forms.Label();
			this.textFN = new System.Windows.Forms.TextBox();
			this.textSN = new System.Windows.Forms.TextBox();
			this.textHomePage = new System.Windows.Forms.TextBox();
			this.textCity = new System.Windows.Forms.TextBox();
			this.textICQ = new System.Windows.Forms.TextBox();
			this.textEMail = new System.Windows.Forms.TextBox();
			this.btnData = new SanktrumControls.BitmapButton();
			this.label4 = new System.Windows.Forms.Label();
			this.label3 = new System.Windows.Forms.Label();
			this.label5 = new System.Windows.Forms.Label();
			this.label6 = new System.Windows.Forms.Label();
			this.label7 = new System.Windows.Forms.Label();
			this.label8 = new System.Windows.Forms.Label();
			// 
			// btnName
			// 
			this.btnName.Down = false;
			this.btnName.Image = ((System.Drawing.Image)(resources.GetObject("btnName.Image")));
			this.btnName.Location = new System.Drawing.Point(128, 41);
			this.btnName.Size = new System.Drawing.Size(104, 17);
			this.btnName.Text = "bitmapButton1";
			this.btnName.Click += new System.EventHandler(this.regBtn_Click);
			// 
			// textName
			// 
			this.textName.BackColor = System.Drawing.Color.FromArgb(((System.Byte)(245)), ((System.Byte)(234)), ((System.Byte)(195)));
			this.textName.Font = new System.Drawing.Font("Verdana", 7F, System.Drawing.FontStyle.Regular);
			this.textName.Location = new System.Drawing.Point(8, 40);
			this.textName.MaxLength = 20;
			this.textName.Size = new System.Drawing.Size(104, 19);
			this.textName.Text = "password";
			this.textName.WordWrap = false;
			this.textName.LostFocus += new System.EventHandler(this.text_LostFocus);
			this.textName.GotFocus += new System.EventHandler(this.text_GotFocus);
			// 
			// label1
			// 
			this.label1.Font = new System.Drawing.Font("Verdana", 8F, System.Drawing.FontStyle.Bold);
			this.label1.Location = new System.Drawing.Point(64, 6);
			this.label1.Size = new System.Drawing.Size(112, 14);
			this.label1.Text = "Personal data";
			this.label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
			// 
			// pictureBox1
			// 
			this.pictureBox1.Size = new System.Drawing.Size(240, 320);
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
			// label2
			// 
			this.label2.Location = new System.Drawing.Point(8, 24);
			this.label2.Size = new System.Drawing.Size(100, 16);
			this.label2.Text = "Your nick name";
			// 
			// textFN
			// 
			this.textFN.BackColor = System.Drawing.Color.FromArgb(((System.Byte)(245)), ((System.Byte)(234)), ((System.Byte)(195)));
			this.textFN.Font = new System.Drawing.Font("Verdana", 7F, System.Drawing.FontStyle.Regular);
			this.textFN.Location = new System.Drawing.Point(8, 88);
			this.textFN.MaxLength = 30;
			this.textFN.Size = new System.Drawing.Size(104, 19);
			this.textFN.Text = "password";
			this.textFN.WordWrap = false;
			this.textFN.LostFocus += new System.EventHandler(this.text_LostFocus);
			this.textFN.GotFocus += new System.EventHandler(this.text_GotFocus);
			// 
			// textSN
			// 
			this.textSN.BackColor = System.Drawing.Color.FromArgb(((System.Byte)(245)), ((System.Byte)(234)), ((System.Byte)(195)));
			this.textSN.Font = new System.Drawing.Font("Verdana", 7F, System.Drawing.FontStyle.Regular);
			this.textSN.Location = new System.Drawing.Point(128, 88);
			this.textSN.MaxLength = 30;
			this.textSN.Size = new System.Drawing.Size(104, 19);
			this.textSN.Text = "password";
			this.textSN.WordWrap = false;
			this.textSN.LostFocus += new System.EventHandler(this.text_LostFocus);
			this.textSN.GotFocus += new System.EventHandler(this.text_GotFocus);
			// 
			// textHomePage
			// 
			this.textHomePage.BackColor = System.Drawing.Color.FromArgb(((System.Byte)(245)), ((System.Byte)(234)), ((System.Byte)(195)));
			this.textHomePage.Font = new System.Drawing.Font("Verdana", 7F, System.Drawing.FontStyle.Regular);
			this.textHomePage.Location = new System.Drawing.Point(8, 120);
			this.textHomePage.MaxLength = 30;
			this.textHomePage.Size = new System.Drawing.Size(104, 19);
			this.textHomePage.Text = "password";
			this.textHomePage.WordWrap = false;
			this.textHomePage.LostFocus += new System.EventHandler(this.text_LostFocus);
			this.textHomePage.GotFocus += new System.EventHandler(this.text_GotFocus);
			// 
			// textCity
			// 
			this.textCity.BackColor = System.Drawing.Color.FromArgb(((System.Byte)(245)), ((System.Byte)(234)), ((System.Byte)(195)));
			this.textCity.Font = new System.Drawing.Font("Verdana", 7F, System.Drawing.FontStyle.Regular);
			this.textCity.Location = new System.Drawing.Point(128, 120);
			this.textCity.MaxLength = 30;
			this.textCity.Size = new System.Drawing.Size(104, 19);
			this.textCity.Text = "password";
			this.textCity.WordWrap = false;
			this.textCity.LostFocus += new System.EventHandler(this.text_LostFocus);
			this.textCity.GotFocus += new System.EventHandler(this.text_GotFocus);
			// 
			// textICQ
			// 
			this.textICQ.BackColor = System.Drawing.Color.FromArgb(((System.Byte)(245)), ((System.Byte)(234)), ((System.Byte)(195)));
			this.textICQ.Font = new System.Drawing.Font("Verdana", 7F, System.Drawing.FontStyle.Regular);
			this.textICQ.Location = new System.Drawing.Point(8, 152);
			this.textICQ.MaxLength = 30;
			this.textICQ.Size = new System.Drawing.Size(104, 19);
			this.textICQ.Text = "password";
			this.textICQ.WordWrap = false;
			this.textICQ.LostFocus += new System.EventHandler(this.text_LostFocus);
			this.textICQ.GotFocus += new System.EventHandler(this.text_GotFocus);
			// 
			// textEMail
			// 
			this.textEMail.BackColor = System.Drawing.Color.FromArgb(((System.Byte)(245)), ((System.Byte)(234)), ((System.Byte)(195)));
			this.textEMail.Font = new System.Drawing.Font("Verdana", 7F, System.Drawing.FontStyle.Regular);
			this.textEMail.Location = new System.Drawing.Point(128, 152);
			this.textEMail.MaxLength = 30;
			this.textEMail.Size = new System.Drawing.Size(104, 19);
			this.textEMail.Text = "password";
			this.textEMail.WordWrap = false;
			this.textEMail.LostFocus += new System.EventHandler(this.text_LostFocus);
			this.textEMail.GotFocus += new System.EventHandler(this.text_GotFocus);
			// 
			// btnData
			// 
			this.btnData.Down = false;
			this.btnData.Image = ((System.Drawing.Image)(resources.GetObject("btnData.Image")));
			this.btnData.Location = new System.Drawing.Point(128, 176);
			this.btnData.Size = new System.Drawing.Size(104, 17);
			this.btnData.Text = "bitmapButton1";
			this.btnData.Click += new System.EventHandler(this.btnData_Click);
			// 
			// label4
			// 
			this.label4.Font = new System.Drawing.Font("Microsoft Sans Serif", 7F, System.Drawing.FontStyle.Regular);
			this.label4.Location = new System.Drawing.Point(8, 107);
			this.label4.Size = new System.Drawing.Size(100, 10);
			this.label4.Text = "Your homepage";
			// 
			// label3
			// 
			this.label3.Font = new System.Drawing.Font("Microsoft Sans Serif", 7F, System.Drawing.FontStyle.Regular);
			this.label3.Location = new System.Drawing.Point(8, 76);
			this.label3.Size = new System.Drawing.Size(100, 10);
			this.label3.Text = "Your first name";
			// 
			// label5
			// 
			this.label5.Font = new System.Drawing.Font("Microsoft Sans Serif", 7F, System.Drawing.FontStyle.Regular);
			this.label5.Location = new System.Drawing.Point(128, 76);
			this.label5.Size = new System.Drawing.Size(100, 10);
			this.label5.Text = "Your second name";
			// 
			// label6
			// 
			this.label6.Font = new System.Drawing.Font("Microsoft Sans Serif", 7F, System.Drawing.FontStyle.Regular);
			this.label6.Location = new System.Drawing.Point(128, 107);
			this.label6.Size = new System.Drawing.Size(100, 11);
			this.label6.Text = "Your city";
			// 
			// label7
			// 
			this.label7.Font = new System.Drawing.Font("Microsoft Sans Serif", 7F, System.Drawing.FontStyle.Regular);
			this.label7.Location = new System.Drawing.Point(8, 139);
			this.label7.Size = new System.Drawing.Size(100, 10);
			this.label7.Text = "Your ICQ";
			// 
			// label8
			// 
			this.label8.Font = new System.Drawing.Font("Microsoft Sans Serif", 7F, System.Drawing.FontStyle.Regular);
			this.label8.Location = new System.Drawing.Point(128, 139);
			this.label8.Size = new System.Drawing.Size(100, 10);
			this.label8.Text = "Your e-mail";
			// 
			// _settFrm
			// 
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None;
			this.ClientSize = new System.Drawing.Size(240, 320);
			this.ControlBox = false;
			this.Controls.Add(this.label8);
			this.Controls.Add(this.label7);
			this.Controls.Add(this.label6);
			this.Controls.Add(this.label5);
			this.Controls.Add(this.label3);
			this.Controls.Add(this.label4);
			this.Controls.Add(this.btnData);
			this.Controls.Add(this.textEMail);
			this.Controls.Add(this.textICQ);
			this.Controls.Add(this.textCity);
			this.Controls.Add(this.textHomePage);
			this.Controls.Add(this.textSN);
			this.Controls.Add(this.textFN);
			this.Controls.Add(this.label2);
			this.Controls.Add(this.closeBtn);
			this.Controls.Add(this.label1);
			this.Controls.Add(this.textName);
			this.Controls.Add(this.btnName);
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
			this.WindowState = System.Windows.Forms.FormWindowState.Maximized;

			pictureBox1.Image=new System.Drawing.Bitmap(GetType().Module.Assembly.GetManifestResourceStream("SanktrumNET.pics.mainback.gif"));

			// The text boxes take their values from the shared SH.PD object.
			textFN.Text=Shared.SH.PD.FirstName;
			textSN.Text=Shared.SH.PD.SecondName;
			textHomePage.Text=Shared.SH.PD.HomePage;
			textCity.Text=Shared.SH.PD.City;
			textICQ.Text=Shared.SH.PD.ICQ;
			textEMail.Text=Shared.SH.PD.EMail;		

			textName.Text=Shared.SH.PlayerName;
			// IndexOf returns 0 only when the name starts with "Player". For example, "Player17"
			// gives 0 and stays editable, "Knight" gives -1 and "MyPlayer" gives 2, and both of
			// those are disabled.
			if(Shared.SH.PlayerName.IndexOf("Player")!=0)
			{
				textName.Enabled=false;
				btnName.Enabled=false;
			}
			else
			{
				textName.Enabled=true;
				btnName.Enabled=true;
			}
		}
		
		private void text_GotFocus(object sender, System.EventArgs e)
		{
			API.SipShowIM(API.SIPF_FLAG.SIPF_ON);
		}

		private void text_LostFocus(object sender, System.EventArgs e)
		{
			API.SipShowIM(API.SIPF_FLAG.SIPF_OFF);
		}

		private void closeBtn_Click(object sender, System.EventArgs e)
		{
			// Closing discards any edits; nothing is copied into SH.PD.
			ShGui.pDrawFrm.Show();
			Hide();		
		}

		private void regBtn_Click(object sender, System.EventArgs e)
		{
			// The form is hidden before the command is sent.
			API.SipShowIM(API.SIPF_FLAG.SIPF_OFF);
			ShGui.pDrawFrm.Show();
			Hide();

			// Only SH.PlayerNewName is set here; SH.PlayerName is left unchanged. The name is sent
			// in the default encoding with a trailing zero byte.
			SH.PlayerNewName=textName.Text;
			TCP.CTCPCmd cmd=new TCP.CTCPCmd(TCP.TCP_CMD.CMD_CHANGE_OWNER_NAME);
			cmd.Attach(System.Text.Encoding.Default.GetBytes(Shared.SH.PlayerNewName+(char)0));
			Shared.SH.tcp.Send(cmd);
		}

		private void _regFrm_Closing(object sender, System.ComponentModel.CancelEventArgs e)
		{
			// Resets the wait cursor to the default when the form closes.
			System.Windows.Forms.Cursor.Current=System.Windows.Forms.Cursors.Default;		
		}

		private void btnData_Click(object sender, System.EventArgs e)
		{						
			// The fields are written into SH.PD and saved locally before anything is sent over the
			// network.
			Shared.SH.PD.FirstName=textFN.Text;
			Shared.SH.PD.SecondName=textSN.Text;
			Shared.SH.PD.HomePage=textHomePage.Text;
			Shared.SH.PD.City=textCity.Text;
			Shared.SH.PD.ICQ=textICQ.Text;
			Shared.SH.PD.EMail=textEMail.Text;
			Shared.SH.PD.Save();

			API.SipShowIM(API.SIPF_FLAG.SIPF_OFF);
			ShGui.pDrawFrm.Show();
			Hide();

			TCP.CTCPCmd cmd2=new TCP.CTCPCmd(TCP.TCP_CMD.CMD_PERSONAL_INFO2);
			cmd2.Attach(Shared.SH.PD.ToData());
			Shared.SH.tcp.Send(cmd2);
			// The notice is shown as soon as Send returns, without waiting for any reply.
			Shared.SH.Output(Shared.MessageType.MSG_NOTICE,"User data successfully set.",System.DateTime.Now,0,0,0,true,false);
		}

	}
}
