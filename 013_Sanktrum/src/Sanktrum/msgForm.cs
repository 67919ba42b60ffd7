/*
 * A messaging form for sending a chat line to one other player or to everyone. The constructor
 * fills the recipient list, with "To All" first and then every other player. Sending packs the
 * text into a private-message command and echoes direct messages into the history box. While open,
 * the form registers itself in ShGui.pMsgFrm and clears that reference when closed.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using Microsoft.WindowsCE.Forms;
using System.Reflection;
using System.Text;
using Sanktrum.Shared;
using Sanktrum.TCP;
using Sanktrum.TransmitTypes;
using WinAPI;

namespace Sanktrum
{
	/// <summary>
	/// Summary description for msgForm.
	/// </summary>
	public class msgForm : System.Windows.Forms.Form
	{
		private SanktrumControls.BitmapButton closeBtn;
		private System.Windows.Forms.Label label1;
		public System.Windows.Forms.ComboBox combo;
		public System.Windows.Forms.TextBox textB1;
		private System.Windows.Forms.TextBox textB2;
		private SanktrumControls.BitmapButton btnSend;
		private System.Windows.Forms.PictureBox pct;

		public msgForm(uint player_uid)
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();

			this.combo.Items.Add("To All");
			// j is the combo index the next non-self player will occupy. Skipping self keeps it
			// aligned: with players [self, B, C] and player_uid of C, C lands at index 2.
			int j = 1;
			foreach (PlayerInfo info in SH.Players.list)
			{
				if (SH.UID != info.UID)
				{
					this.combo.Items.Add(info.name);
				}
				if ((player_uid != 0) && info.UID == player_uid)
				{
					this.combo.SelectedIndex = j;
				}
				if (SH.UID != info.UID) j++;
			}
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
			System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(msgForm));
			this.pct = new System.Windows.Forms.PictureBox();
			this.label1 = new System.Windows.Forms.Label();
			this.combo = new System.Windows.Forms.ComboBox();
			this.textB1 = new System.Windows.Forms.TextBox();
			this.textB2 = new System.Windows.Forms.TextBox();
			this.closeBtn = new SanktrumControls.BitmapButton();
			this.btnSend = new SanktrumControls.BitmapButton();
			// 
			// pct
			// 
			this.pct.Size = new System.Drawing.Size(240, 320);
			// 
			// label1
			// 
			this.label1.Font = new System.Drawing.Font("Verdana", 8F, System.Drawing.FontStyle.Bold);
			this.label1.Location = new System.Drawing.Point(66, 6);
			this.label1.Size = new System.Drawing.Size(112, 14);
			this.label1.Text = "Messenger";
			this.label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
			// 
			// combo
			// 
			this.combo.Location = new System.Drawing.Point(12, 28);
			this.combo.Size = new System.Drawing.Size(218, 21);
			// 
			// textB1
			// 
			this.textB1.AcceptsReturn = true;
			this.textB1.AcceptsTab = true;
			this.textB1.Font = new System.Drawing.Font("Verdana", 7F, System.Drawing.FontStyle.Regular);
			this.textB1.Location = new System.Drawing.Point(12, 52);
			this.textB1.Multiline = true;
			this.textB1.ReadOnly = true;
			this.textB1.ScrollBars = System.Windows.Forms.ScrollBars.Vertical;
			this.textB1.Size = new System.Drawing.Size(218, 136);
			this.textB1.Text = "";
			// 
			// textB2
			// 
			this.textB2.Font = new System.Drawing.Font("Verdana", 7F, System.Drawing.FontStyle.Regular);
			this.textB2.Location = new System.Drawing.Point(12, 190);
			this.textB2.MaxLength = 500;
			this.textB2.Size = new System.Drawing.Size(218, 19);
			this.textB2.Text = "";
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
			// btnSend
			// 
			this.btnSend.Down = false;
			this.btnSend.Image = ((System.Drawing.Image)(resources.GetObject("btnSend.Image")));
			this.btnSend.Location = new System.Drawing.Point(128, 296);
			this.btnSend.Size = new System.Drawing.Size(104, 17);
			this.btnSend.Text = "bitmapButton1";
			this.btnSend.Click += new System.EventHandler(this.btnSend_Click);
			// 
			// msgForm
			// 
			this.Text = "Sanktrum.NET";
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None;
			this.ClientSize = new System.Drawing.Size(240, 320);
			this.Controls.Add(this.closeBtn);
			this.Controls.Add(this.btnSend);
			this.Controls.Add(this.textB2);
			this.Controls.Add(this.textB1);
			this.Controls.Add(this.combo);
			this.Controls.Add(this.label1);
			this.Controls.Add(this.pct);
			this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
			this.Load += new System.EventHandler(this.msgForm_Load);
			this.Closed += new System.EventHandler(this.msgForm_Closed);

		}
		#endregion

		private void closeBtn_Click(object sender, System.EventArgs e)
		{
			ShGui.pDrawFrm.Show();
			API.SipShowIM(API.SIPF_FLAG.SIPF_OFF);
			Close();
		}

		private void msgForm_Load(object sender, System.EventArgs e)
		{
			this.WindowState = FormWindowState.Maximized;
			pct.Image = new Bitmap(this.GetType().Module.Assembly.GetManifestResourceStream("SanktrumNET.pics.mainback.gif"));
			API.SipShowIM(API.SIPF_FLAG.SIPF_ON);
			this.textB2.Focus();

			// Publishes this form so other code can reach it while it is open; msgForm_Closed sets
			// it back to null.
			ShGui.pMsgFrm = this;
		}

		private void msgForm_Closed(object sender, System.EventArgs e)
		{
			ShGui.pMsgFrm = null;
		}

		/// <summary>
		/// Needs a selected recipient; empty text is ignored silently. The text is sent
		/// NUL-terminated in the default encoding.
		/// </summary>
		private void btnSend_Click(object sender, System.EventArgs e)
		{
			if (combo.SelectedIndex >= 0)
			{
				if (textB2.Text.Length > 0)
				{
					CTCPCmd tcmd = new CTCPCmd(TCP_CMD.CMD_PRIVATE_MESSAGE);
					string str = this.textB2.Text;
					textB2.Text = "";
					tcmd.Attach(Encoding.Default.GetBytes(str + '\0'));
					str = "<" + SH.PlayerName + " - " + combo.Items[combo.SelectedIndex] + "> " + str;
					// Only direct messages are echoed locally, to the output and the history box;
					// "To All" is not echoed here.
					if (combo.SelectedIndex > 0)
					{
						SH.Output(MessageType.MSG_MESSAGE, str, DateTime.Now, 0,0,0, false, true);
						textB1.Text += (textB1.Text.Length > 0 ? "\r\n" : "") + str;
					}
					// Resolves the recipient UID by the first player whose name equals the
					// selected item.
					foreach (PlayerInfo info in SH.Players.list)
					{
						if (info.name == combo.Items[combo.SelectedIndex].ToString())
						{
							tcmd.SetP(1, info.UID);
							break;
						}
					}
					// Index 0 is "To All": P1 becomes 0xffffffff and PB(2,1) is set to 1.
					if (combo.SelectedIndex == 0)
					{
						tcmd.SetP(1, 0xffffffff);
						tcmd.SetPB(2, 1, 1);
					}
					SH.tcp.Send(tcmd);
				}
			}
			else
			{
				SH.Error("Please select recepient first!");
				API.SipShowIM(API.SIPF_FLAG.SIPF_ON);
			}
		}
	}
}
