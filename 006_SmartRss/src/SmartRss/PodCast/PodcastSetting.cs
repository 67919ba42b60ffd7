/*
 * Shows and edits the podcast download settings held in a SmartRssConfig, inside a panel that
 * scrolls vertically. The constructor runs four steps in order: build the controls, translate
 * their texts, load the config values, then lay the controls out by measuring the translated label
 * texts. Each focus handler calls SetScrollPosition, which shifts the panel so the focused control
 * comes into view. Only the Done menu writes the edited values back into the shared config and
 * saves it; Cancel just closes the form.
 */
using OpenNETCF.Windows.Forms;
using System;
using System.Drawing;
using System.Resources;
using System.Windows.Forms;

namespace SmartRss.PodCast
{
	public class PodcastSetting : Form
	{
		private MainMenu mainMenu1;
		private MenuItem mnuDone;
		private MenuItem mnuCancel;
		private CheckBox chkAutoDownload;
		private Label lblAutoDownload;
		private CheckBox chkResume;
		private Label lblResume;
		private ComboBox comboMaxDownloads;
		private Label lblMaxDownloads;
		private ComboBox comboWarning;
		private VScrollBar vs;
		private Label lblWarning;
		private Panel panel1;
		private TextBox txtPlayerName;
		private CheckBox chkUsePlayer;
		private Label lblUsePlayer;
		/// <summary>
		/// Config object supplied by the caller; mnuDone_Click is the only method that writes to
		/// it.
		/// </summary>
		private SmartRssConfig _config;
		private ResourceManager _resManager;
		private CheckBox chkSendAlert;
		private Label lblSendAlert;
		private Label lblRetry;
		private TextBox txtRetry;
		private Label lblRetryWait;
		private TextBox txtRetryWait;
		/// <summary>
		/// Language code passed to Helper.TranslateForm. It falls back to "en" when the config has
		/// no language set.
		/// </summary>
		private string currentLang;

		/// <summary>
		/// Translation must run before layoutControls, because the layout sizes each label from its
		/// current Text. initControls must run after InitializeComponent, because it looks up
		/// values among the combo items that InitializeComponent adds.
		/// </summary>
		public PodcastSetting(SmartRssConfig pConfig, ResourceManager pResManager)
		{
			_config = pConfig;
			_resManager = pResManager;

			InitializeComponent();
			if (pConfig.Lang == "")
			{
				currentLang = "en";
			}
			else
			{
				currentLang = pConfig.Lang;
			}
			Helper.TranslateForm(this, _resManager, currentLang);
			initControls();
			layoutControls();
		}

		protected override void Dispose(bool disposing)
		{
			base.Dispose(disposing);
		}

		/// <summary>
		/// The designer positions and widths set here are mostly overwritten by layoutControls.
		/// Combo items are strings, so initControls matches config values as strings and
		/// mnuDone_Click parses them back to ints.
		/// </summary>
		private void InitializeComponent()
		{
			this.panel1 = new Panel();
			this.chkAutoDownload = new CheckBox();
			this.lblAutoDownload = new Label();
			this.chkResume = new CheckBox();
			this.lblResume = new Label();
			this.lblWarning = new Label();
			this.comboWarning = new ComboBox();
			this.lblMaxDownloads = new Label();
			this.comboMaxDownloads = new ComboBox();
			this.chkUsePlayer = new CheckBox();
			this.lblUsePlayer = new Label();
			this.txtPlayerName = new TextBox();
			this.chkSendAlert = new CheckBox();
			this.lblSendAlert = new Label();
			this.lblRetry = new Label();
			this.txtRetry = new TextBox();
			this.lblRetryWait = new Label();
			this.txtRetryWait = new TextBox();
			this.mainMenu1 = new MainMenu();
			this.mnuDone = new MenuItem();
			this.mnuCancel = new MenuItem();
			this.vs = new VScrollBar();
			this.panel1.Controls.Add(this.chkAutoDownload);
			this.panel1.Controls.Add(this.lblAutoDownload);
			this.panel1.Controls.Add(this.chkResume);
			this.panel1.Controls.Add(this.lblResume);
			this.panel1.Controls.Add(this.lblWarning);
			this.panel1.Controls.Add(this.comboWarning);
			this.panel1.Controls.Add(this.lblMaxDownloads);
			this.panel1.Controls.Add(this.comboMaxDownloads);
			this.panel1.Controls.Add(this.chkUsePlayer);
			this.panel1.Controls.Add(this.lblUsePlayer);
			this.panel1.Controls.Add(this.txtPlayerName);
			this.panel1.Controls.Add(this.chkSendAlert);
			this.panel1.Controls.Add(this.lblSendAlert);
			this.panel1.Controls.Add(this.lblRetry);
			this.panel1.Controls.Add(this.txtRetry);
			this.panel1.Controls.Add(this.lblRetryWait);
			this.panel1.Controls.Add(this.txtRetryWait);
			this.panel1.Location = new System.Drawing.Point(8, 8);
			this.panel1.Size = new System.Drawing.Size(152, 640);
			this.chkAutoDownload.Checked = true;
			this.chkAutoDownload.CheckState = CheckState.Checked;
			this.chkAutoDownload.Font = new System.Drawing.Font("Nina", 9.75f, FontStyle.Regular);
			this.chkAutoDownload.Location = new System.Drawing.Point(8, 8);
			this.chkAutoDownload.Size = new System.Drawing.Size(16, 24);
			this.chkAutoDownload.GotFocus += new EventHandler(this.chkAutoDownload_GotFocus);
			this.lblAutoDownload.Font = new System.Drawing.Font("Nina", 9.75f, FontStyle.Regular);
			this.lblAutoDownload.Location = new System.Drawing.Point(32, 8);
			this.lblAutoDownload.Size = new System.Drawing.Size(112, 48);
			this.lblAutoDownload.Text = "Download new podcasts automatically";
			this.chkResume.Checked = true;
			this.chkResume.CheckState = CheckState.Checked;
			this.chkResume.Font = new System.Drawing.Font("Nina", 9.75f, FontStyle.Regular);
			this.chkResume.Location = new System.Drawing.Point(8, 64);
			this.chkResume.Size = new System.Drawing.Size(16, 24);
			this.chkResume.GotFocus += new EventHandler(this.chkResume_GotFocus);
			this.lblResume.Font = new System.Drawing.Font("Nina", 9.75f, FontStyle.Regular);
			this.lblResume.Location = new System.Drawing.Point(32, 64);
			this.lblResume.Size = new System.Drawing.Size(152, 40);
			this.lblResume.Text = "Resume unfinished downloads on startup";
			this.lblWarning.Font = new System.Drawing.Font("Nina", 9.75f, FontStyle.Regular);
			this.lblWarning.Location = new System.Drawing.Point(8, 112);
			this.lblWarning.Size = new System.Drawing.Size(136, 32);
			this.lblWarning.Text = "Low storage space warning limit (MB):";
			this.comboWarning.Font = new System.Drawing.Font("Nina", 9.75f, FontStyle.Regular);
			this.comboWarning.Items.Add("2");
			this.comboWarning.Items.Add("3");
			this.comboWarning.Items.Add("4");
			this.comboWarning.Items.Add("5");
			this.comboWarning.Location = new System.Drawing.Point(8, 160);
			this.comboWarning.Size = new System.Drawing.Size(152, 24);
			this.comboWarning.GotFocus += new EventHandler(this.comboWarning_GotFocus);
			this.lblMaxDownloads.Font = new System.Drawing.Font("Nina", 9.75f, FontStyle.Regular);
			this.lblMaxDownloads.Location = new System.Drawing.Point(8, 200);
			this.lblMaxDownloads.Size = new System.Drawing.Size(144, 32);
			this.lblMaxDownloads.Text = "Max. simultaneous downloads:";
			this.comboMaxDownloads.Font = new System.Drawing.Font("Nina", 9.75f, FontStyle.Regular);
			this.comboMaxDownloads.Items.Add("1");
			this.comboMaxDownloads.Items.Add("2");
			this.comboMaxDownloads.Items.Add("3");
			this.comboMaxDownloads.Items.Add("4");
			this.comboMaxDownloads.Items.Add("5");
			this.comboMaxDownloads.Location = new System.Drawing.Point(16, 248);
			this.comboMaxDownloads.Size = new System.Drawing.Size(112, 24);
			this.comboMaxDownloads.GotFocus += new EventHandler(this.comboMaxDownloads_GotFocus);
			this.chkUsePlayer.Font = new System.Drawing.Font("Nina", 9.75f, FontStyle.Regular);
			this.chkUsePlayer.Location = new System.Drawing.Point(16, 288);
			this.chkUsePlayer.Size = new System.Drawing.Size(16, 24);
			this.chkUsePlayer.GotFocus += new EventHandler(this.chkUsePlayer_GotFocus);
			this.chkUsePlayer.CheckStateChanged += new EventHandler(this.chkUsePlayer_CheckStateChanged);
			this.lblUsePlayer.Font = new System.Drawing.Font("Nina", 9.75f, FontStyle.Regular);
			this.lblUsePlayer.Location = new System.Drawing.Point(24, 320);
			this.lblUsePlayer.Size = new System.Drawing.Size(152, 22);
			this.lblUsePlayer.Text = "Use user selected player (Press center key to select):";
			this.txtPlayerName.Font = new System.Drawing.Font("Nina", 9.75f, FontStyle.Regular);
			this.txtPlayerName.Location = new System.Drawing.Point(16, 360);
			this.txtPlayerName.Size = new System.Drawing.Size(120, 23);
			this.txtPlayerName.Text = "";
			this.txtPlayerName.GotFocus += new EventHandler(this.txtPlayerName_GotFocus);
			this.txtPlayerName.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.txtPlayerName_KeyPress);
			this.chkSendAlert.Font = new System.Drawing.Font("Nina", 9.75f, FontStyle.Regular);
			this.chkSendAlert.Location = new System.Drawing.Point(16, 408);
			this.chkSendAlert.Size = new System.Drawing.Size(16, 24);
			this.chkSendAlert.GotFocus += new EventHandler(this.chkSendAlert_GotFocus);
			this.lblSendAlert.Font = new System.Drawing.Font("Nina", 9.75f, FontStyle.Regular);
			this.lblSendAlert.Location = new System.Drawing.Point(24, 448);
			this.lblSendAlert.Size = new System.Drawing.Size(152, 22);
			this.lblSendAlert.Text = "Send download completion alert ";
			this.lblRetry.Font = new System.Drawing.Font("Nina", 9.75f, FontStyle.Regular);
			this.lblRetry.Location = new System.Drawing.Point(24, 488);
			this.lblRetry.Size = new System.Drawing.Size(152, 22);
			this.lblRetry.Text = "# of retries before fail a downloading job:";
			this.txtRetry.Font = new System.Drawing.Font("Nina", 9.75f, FontStyle.Regular);
			this.txtRetry.Location = new System.Drawing.Point(32, 528);
			this.txtRetry.Size = new System.Drawing.Size(152, 23);
			this.txtRetry.Text = "";
			this.txtRetry.GotFocus += new EventHandler(this.txtRetry_GotFocus);
			this.lblRetryWait.Font = new System.Drawing.Font("Nina", 9.75f, FontStyle.Regular);
			this.lblRetryWait.Location = new System.Drawing.Point(32, 576);
			this.lblRetryWait.Size = new System.Drawing.Size(152, 22);
			this.lblRetryWait.Text = "Time to wait until next retry in seconds:";
			this.txtRetryWait.Font = new System.Drawing.Font("Nina", 9.75f, FontStyle.Regular);
			this.txtRetryWait.Location = new System.Drawing.Point(40, 616);
			this.txtRetryWait.Size = new System.Drawing.Size(152, 23);
			this.txtRetryWait.Text = "";
			this.txtRetryWait.GotFocus += new EventHandler(this.txtRetryWait_GotFocus);
			this.mainMenu1.MenuItems.Add(this.mnuDone);
			this.mainMenu1.MenuItems.Add(this.mnuCancel);
			this.mnuDone.Text = "Done";
			this.mnuDone.Click += new EventHandler(this.mnuDone_Click);
			this.mnuCancel.Text = "Cancel";
			this.mnuCancel.Click += new EventHandler(this.mnuCancel_Click);
			this.vs.Location = new System.Drawing.Point(168, 0);
			this.vs.Maximum = 91;
			this.vs.Size = new System.Drawing.Size(6, 100);
			this.ClientSize = new System.Drawing.Size(176, 673);
			this.ControlBox = false;
			this.Controls.Add(this.vs);
			this.Controls.Add(this.panel1);
			this.Font = new System.Drawing.Font("Nina", 9.75f, FontStyle.Regular);
			this.Menu = this.mainMenu1;
			this.Text = "Podcast Settings";
		}

		/// <summary>
		/// Copies every control value into the config, then saves the config to file and closes the
		/// form. int.Parse on SelectedItem relies on initControls having selected an item in both
		/// combos.
		/// </summary>
		private void mnuDone_Click(object sender, EventArgs e)
		{
			this._config.AutoDownloadPoadcasts = this.chkAutoDownload.Checked;
			this._config.ResumeDownloadOnStartup = this.chkResume.Checked;
			this._config.MaxDownloadJob = int.Parse(this.comboMaxDownloads.SelectedItem.ToString());
			this._config.LowSpaceWarningLevel = int.Parse(this.comboWarning.SelectedItem.ToString());
			this._config.UsePlayer = this.chkUsePlayer.Checked;
			this._config.PlayerName = this.txtPlayerName.Text;
			this._config.SendAlert = this.chkSendAlert.Checked;
			// The two retry fields are parsed one after the other, and any failure is swallowed.
			// For example, "3" and "x" store ReTryCount = 3 but leave ReTryWait unchanged.
			try
			{
				this._config.ReTryCount = int.Parse(this.txtRetry.Text);
				this._config.ReTryWait = int.Parse(this.txtRetryWait.Text);
			}
			catch { }
			this._config.SaveConfigToFile();
			ApplicationEx.DoEvents();
			this.Close();
		}

		/// <summary>
		/// Closes without touching _config, so any edits are discarded.
		/// </summary>
		private void mnuCancel_Click(object sender, EventArgs e)
		{
			this.Close();
		}

		/// <summary>
		/// Stacks the controls top to bottom with 5 px gaps, and each control spans the panel width
		/// minus 5 px margins. Wrapped labels get their measured text height plus 2, so translated
		/// texts of any length fit.
		/// </summary>
		private void layoutControls()
		{
			// Graphics object used only for text measurement; it is disposed at the end of the
			// method.
			System.Drawing.Graphics formGraphics = this.CreateGraphics();
			this.vs.Left = ClientRectangle.Right - vs.Width;
			this.vs.Height = ClientSize.Height;
			// The panel starts at the origin and leaves room on the right for the scrollbar.
			panel1.Bounds = new System.Drawing.Rectangle(0, 0, ClientSize.Width - vs.Width, ClientSize.Height);
			this.chkAutoDownload.Left = this.panel1.Left + 5;
			this.lblAutoDownload.Left = this.chkAutoDownload.Right + 5;
			this.lblAutoDownload.Width = this.panel1.Right - this.lblAutoDownload.Left - 5;
			System.Drawing.SizeF ss = Helper.MeasureStringExtend(formGraphics, this.lblAutoDownload.Text, this.Font, this.lblAutoDownload.Width);
			this.lblAutoDownload.Height = (int)ss.Height + 2;
			this.chkResume.Top = this.lblAutoDownload.Bottom + 5;
			this.chkResume.Left = this.panel1.Left + 5;
			this.lblResume.Top = this.chkResume.Top;
			this.lblResume.Left = this.chkResume.Right + 5;
			this.lblResume.Width = this.panel1.Right - this.lblResume.Left - 5;
			ss = Helper.MeasureStringExtend(formGraphics, this.lblResume.Text, this.Font, this.lblResume.Width);
			this.lblResume.Height = (int)ss.Height + 2;
			this.lblWarning.Top = this.lblResume.Bottom + 5;
			this.lblWarning.Left = this.panel1.Left + 5;
			this.lblWarning.Width = this.panel1.Right - this.lblWarning.Left - 5;
			ss = Helper.MeasureStringExtend(formGraphics, this.lblWarning.Text, this.Font, this.lblWarning.Width);
			this.lblWarning.Height = (int)ss.Height + 2;
			this.comboWarning.Top = this.lblWarning.Bottom + 5;
			this.comboWarning.Left = this.panel1.Left + 5;
			this.comboWarning.Width = this.panel1.Right - this.comboWarning.Left - 5;
			this.lblMaxDownloads.Top = this.comboWarning.Bottom + 5;
			this.lblMaxDownloads.Left = this.panel1.Left + 5;
			this.lblMaxDownloads.Width = this.panel1.Right - this.lblMaxDownloads.Left - 5;
			ss = Helper.MeasureStringExtend(formGraphics, this.lblMaxDownloads.Text, this.Font, this.lblMaxDownloads.Width);
			this.lblMaxDownloads.Height = (int)ss.Height + 2;
			this.comboMaxDownloads.Top = this.lblMaxDownloads.Bottom + 5;
			this.comboMaxDownloads.Left = this.panel1.Left + 5;
			this.comboMaxDownloads.Width = this.panel1.Right - this.comboMaxDownloads.Left - 5;
			this.chkUsePlayer.Top = this.comboMaxDownloads.Bottom + 5;
			this.chkUsePlayer.Left = this.panel1.Left + 5;
			this.lblUsePlayer.Top = this.chkUsePlayer.Top;
			this.lblUsePlayer.Left = this.chkUsePlayer.Right + 5;
			this.lblUsePlayer.Width = this.panel1.Right - this.lblUsePlayer.Left - 5;
			ss = Helper.MeasureStringExtend(formGraphics, this.lblUsePlayer.Text, this.Font, this.lblUsePlayer.Width);
			this.lblUsePlayer.Height = (int)ss.Height + 2;
			this.txtPlayerName.Top = this.lblUsePlayer.Bottom + 5;
			this.txtPlayerName.Left = this.panel1.Left + 5;
			this.txtPlayerName.Width = this.panel1.Right - this.txtPlayerName.Left - 5;
			this.chkSendAlert.Top = this.txtPlayerName.Bottom + 5;
			this.chkSendAlert.Left = this.panel1.Left + 5;
			this.lblSendAlert.Top = this.chkSendAlert.Top;
			this.lblSendAlert.Left = this.chkSendAlert.Right + 5;
			this.lblSendAlert.Width = this.panel1.Right - this.lblSendAlert.Left - 5;
			ss = Helper.MeasureStringExtend(formGraphics, this.lblSendAlert.Text, this.Font, this.lblSendAlert.Width);
			this.lblSendAlert.Height = (int)ss.Height + 2;
			this.lblRetry.Top = this.lblSendAlert.Bottom + 5;
			this.lblRetry.Left = this.panel1.Left + 5;
			this.lblRetry.Width = this.panel1.Right - this.lblRetry.Left - 5;
			this.lblRetry.Height = Helper.MeasureLabelHeight(formGraphics, this.lblRetry);
			this.txtRetry.Top = this.lblRetry.Bottom + 5;
			this.txtRetry.Left = this.panel1.Left + 5;
			this.txtRetry.Width = this.panel1.Right - this.txtRetry.Left - 5;
			this.lblRetryWait.Top = this.txtRetry.Bottom + 5;
			this.lblRetryWait.Left = this.panel1.Left + 5;
			this.lblRetryWait.Width = this.panel1.Right - this.lblRetryWait.Left - 5;
			this.lblRetryWait.Height = Helper.MeasureLabelHeight(formGraphics, this.lblRetryWait);
			this.txtRetryWait.Top = this.lblRetryWait.Bottom + 5;
			this.txtRetryWait.Left = this.panel1.Left + 5;
			this.txtRetryWait.Width = this.panel1.Right - this.txtRetryWait.Left - 5;
			// The panel grows to 15 px below the last text box, so it can be taller than the form.
			this.panel1.Height = this.txtRetryWait.Bottom + 15;
			this.vs.Minimum = 0;
			// The scroll range equals the part of the panel hidden below the client area, plus 5
			// px. For example, a panel 700 high in a client 300 high gives a Maximum of 405.
			this.vs.Maximum = panel1.Height - ClientSize.Height + 5;
			formGraphics.Dispose();
		}

		/// <summary>
		/// Fills the controls from the config. A combo value with no matching item falls back to a
		/// fixed index.
		/// </summary>
		private void initControls()
		{
			chkAutoDownload.Checked = this._config.AutoDownloadPoadcasts;
			chkResume.Checked = this._config.ResumeDownloadOnStartup;
			int itemIndex = this.comboMaxDownloads.Items.IndexOf(this._config.MaxDownloadJob.ToString());
			if (itemIndex >= 0)
			{
				this.comboMaxDownloads.SelectedIndex = itemIndex;
			}
			else
			{
				// Index 1 is the item "2". For example, a MaxDownloadJob of 7 has no match and
				// shows "2".
				this.comboMaxDownloads.SelectedIndex = 1;
			}
			itemIndex = this.comboWarning.Items.IndexOf(this._config.LowSpaceWarningLevel.ToString());
			if (itemIndex >= 0)
			{
				this.comboWarning.SelectedIndex = itemIndex;
			}
			else
			{
				// Index 0 is also the item "2", the smallest warning level.
				this.comboWarning.SelectedIndex = 0;
			}
			chkUsePlayer.Checked = this._config.UsePlayer;
			this.txtPlayerName.Text = this._config.PlayerName;
			// The player path box is editable only while its checkbox is ticked.
			// chkUsePlayer_CheckStateChanged keeps this in sync afterwards.
			this.txtPlayerName.Enabled = chkUsePlayer.Checked;
			this.txtRetry.Text = this._config.ReTryCount.ToString();
			this.txtRetryWait.Text = this._config.ReTryWait.ToString();
			chkSendAlert.Checked = this._config.SendAlert;
			chkAutoDownload.Focus();
		}

		/// <summary>
		/// vs.Value is the panel's vertical offset, and control Top and Bottom are in panel
		/// coordinates. If the control lies above the visible window, the panel scrolls to its top.
		/// If it lies below, the panel scrolls so its bottom sits 5 px above the window's bottom
		/// edge. For example, with a client height of 300, Value 0 and a control spanning 400–424,
		/// Value becomes 424 − 300 + 5 = 129 and the panel moves to Top −129.
		/// </summary>
		private void SetScrollPosition(object topSender, object bottomSender)
		{
			int top = ((Control)topSender).Top;
			int bottom = ((Control)bottomSender).Bottom;
			int height = bottom - top;
			int current = vs.Value;
			// A control that starts below the current offset and ends inside the visible window
			// needs no scrolling.
			if (current < top)
			{
				if (bottom < current + ClientSize.Height)
					return;
			}
			if (bottom < current + height)
			{
				vs.Value = top;
			}
			if (bottom > current + ClientSize.Height)
			{
				vs.Value = bottom - ClientSize.Height + 5;
			}
			this.panel1.Top = -vs.Value;
		}

		/// <summary>
		/// Every focus handler passes the focused control as both top and bottom, so height is that
		/// control's own height.
		/// </summary>
		private void chkAutoDownload_GotFocus(object sender, EventArgs e)
		{
			SetScrollPosition(sender, sender);
		}

		private void chkResume_GotFocus(object sender, EventArgs e)
		{
			SetScrollPosition(sender, sender);
		}

		private void comboMaxDownloads_GotFocus(object sender, EventArgs e)
		{
			SetScrollPosition(sender, sender);
		}

		private void comboWarning_GotFocus(object sender, EventArgs e)
		{
			SetScrollPosition(sender, sender);
		}

		private void chkUsePlayer_GotFocus(object sender, EventArgs e)
		{
			SetScrollPosition(sender, sender);
		}

		private void txtPlayerName_GotFocus(object sender, EventArgs e)
		{
			SetScrollPosition(sender, sender);
		}

		/// <summary>
		/// Enables or disables the path box whenever the checkbox changes.
		/// </summary>
		private void chkUsePlayer_CheckStateChanged(object sender, EventArgs e)
		{
			this.txtPlayerName.Enabled = this.chkUsePlayer.Checked;
		}

		/// <summary>
		/// Pressing Enter (char 13) opens a file picker limited to .exe files, starting in
		/// DataPath. Handled keeps the key out of the text box. OK replaces the path and cancel
		/// keeps the old one. Refocusing the box also fires its GotFocus scroll handler.
		/// </summary>
		private void txtPlayerName_KeyPress(object sender, System.Windows.Forms.KeyPressEventArgs e)
		{
			char keyChar = e.KeyChar;
			if (keyChar == 13)
			{
				e.Handled = true;
				MilaRa.Windows.Forms.FileDialog dialog = new MilaRa.Windows.Forms.FileDialog(MilaRa.Windows.Forms.FileDialogModes.OpenFile, this._config.Lang);
				dialog.Filter = "Exe Files|*.exe";
				dialog.InitialDir = _config.DataPath;
				DialogResult result = dialog.ShowDialog();
				if (result == DialogResult.OK)
				{
					this.txtPlayerName.Text = dialog.SelectedFileName;
				}
				this.txtPlayerName.Focus();
			}
		}

		private void chkSendAlert_GotFocus(object sender, EventArgs e)
		{
			SetScrollPosition(sender, sender);
		}

		private void txtRetryWait_GotFocus(object sender, EventArgs e)
		{
			SetScrollPosition(sender, sender);
		}

		private void txtRetry_GotFocus(object sender, EventArgs e)
		{
			SetScrollPosition(sender, sender);
		}
	}
}
