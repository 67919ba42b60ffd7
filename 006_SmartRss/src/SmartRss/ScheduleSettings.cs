/*
 * Edits the schedule part of SmartRssConfig in a scrollable form. The constructor builds the
 * controls, then LayoutControls stacks them vertically to fit the measured label text and fills
 * them from the config. A vertical scroll bar's Value is mirrored as the panel's negative Top, and
 * each control's GotFocus handler calls SetScrollPosition to bring that control into view. On
 * Done, ValidateFields checks the minute and start-time boxes. SetupSchedule then writes the
 * values back and saves the config, while Cancel closes the form without changing it.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using OpenNETCF.Windows.Forms;
using System.Resources;

namespace SmartRss
{
	public class ScheduleSettings : System.Windows.Forms.Form
	{
		private System.Windows.Forms.Label lblInstruction3;
		private System.Windows.Forms.TextBox txtMinutes;
		private System.Windows.Forms.Label lblInstruction4;
		private System.Windows.Forms.CheckBox chkStartSmartRss;
		private System.Windows.Forms.Label lblInstruction2;
		private System.Windows.Forms.ComboBox comboEveryHour;
		private System.Windows.Forms.Label lblInstruction1;
		/// <summary>
		/// The scroll bar's Value is the number of pixels the panel is shifted upward.
		/// </summary>
		private System.Windows.Forms.VScrollBar vs;
		private System.Windows.Forms.Panel panel1;
		
		private MainMenu mainMenu1;
		private MenuItem mnuDone;
		private MenuItem mnuCancel;
		private CheckBox chkUseSchedule;
		/// <summary>
		/// Read by LayoutControls and ValidateFields, and written only by SetupSchedule.
		/// </summary>
		private SmartRssConfig _config;
		private TextBox txtStartTimeH;
		private Label label1;
		private TextBox txtStartTimeM;
		private ResourceManager _resManager;

		public ScheduleSettings(SmartRssConfig pConfig, ResourceManager pResManager)
		{
			_config = pConfig;
			_resManager = pResManager;
			// InitializeComponent must run before LayoutControls, which resizes those controls and
			// reads _config, so _config is assigned first.
			InitializeComponent();
			LayoutControls();
		}

		protected override void Dispose( bool disposing )
		{
			base.Dispose( disposing );
		}

		private void InitializeComponent()
		{
			this.panel1 = new System.Windows.Forms.Panel();
			this.chkUseSchedule = new System.Windows.Forms.CheckBox();
			this.lblInstruction1 = new System.Windows.Forms.Label();
			this.comboEveryHour = new System.Windows.Forms.ComboBox();
			this.lblInstruction2 = new System.Windows.Forms.Label();
			this.txtMinutes = new System.Windows.Forms.TextBox();
			this.lblInstruction3 = new System.Windows.Forms.Label();
			this.chkStartSmartRss = new System.Windows.Forms.CheckBox();
			this.lblInstruction4 = new System.Windows.Forms.Label();
			this.txtStartTimeH = new System.Windows.Forms.TextBox();
			this.label1 = new System.Windows.Forms.Label();
			this.txtStartTimeM = new System.Windows.Forms.TextBox();
			this.vs = new System.Windows.Forms.VScrollBar();
			this.mainMenu1 = new MainMenu();
			this.mnuDone = new MenuItem();
			this.mnuCancel = new MenuItem();

			this.panel1.Controls.Add(this.chkUseSchedule);
			this.panel1.Controls.Add(this.lblInstruction1);
			this.panel1.Controls.Add(this.comboEveryHour);
			this.panel1.Controls.Add(this.lblInstruction2);
			this.panel1.Controls.Add(this.txtMinutes);
			this.panel1.Controls.Add(this.lblInstruction3);
			this.panel1.Controls.Add(this.chkStartSmartRss);
			this.panel1.Controls.Add(this.lblInstruction4);
			this.panel1.Controls.Add(this.txtStartTimeH);
			this.panel1.Controls.Add(this.label1);
			this.panel1.Controls.Add(this.txtStartTimeM);
			// 
			// panel1
			// 
			this.panel1.Size = new System.Drawing.Size(184, 288);
			// 
			// chkUseSchedule
			// 
			this.chkUseSchedule.Font = new System.Drawing.Font("Nina", 9.75F, System.Drawing.FontStyle.Regular);
			this.chkUseSchedule.Location = new System.Drawing.Point(8, 9);
			this.chkUseSchedule.Size = new System.Drawing.Size(16, 24);
			this.chkUseSchedule.Click += new System.EventHandler(this.chkUseSchedule_Click);
			this.chkUseSchedule.GotFocus += new System.EventHandler(this.chkUseSchedule_GotFocus);
			// 
			// lblInstruction1
			// 
			this.lblInstruction1.Font = new System.Drawing.Font("Nina", 9.75F, System.Drawing.FontStyle.Regular);
			this.lblInstruction1.Location = new System.Drawing.Point(32, 8);
			this.lblInstruction1.Size = new System.Drawing.Size(152, 22);
			this.lblInstruction1.Text = "If SmartRss is running, get news every";
			// 
			// comboEveryHour
			// 
			this.comboEveryHour.Font = new System.Drawing.Font("Nina", 9.75F, System.Drawing.FontStyle.Regular);
			this.comboEveryHour.Items.Add("1");
			this.comboEveryHour.Items.Add("2");
			this.comboEveryHour.Items.Add("3");
			this.comboEveryHour.Items.Add("4");
			this.comboEveryHour.Items.Add("5");
			this.comboEveryHour.Items.Add("6");

			this.comboEveryHour.Location = new System.Drawing.Point(8, 40);
			this.comboEveryHour.Size = new System.Drawing.Size(152, 24);
			this.comboEveryHour.GotFocus += new System.EventHandler(this.comboEveryHour_GotFocus);
			// 
			// lblInstruction2
			// 
			this.lblInstruction2.Font = new System.Drawing.Font("Nina", 9.75F, System.Drawing.FontStyle.Regular);
			this.lblInstruction2.Location = new System.Drawing.Point(8, 80);
			this.lblInstruction2.Size = new System.Drawing.Size(152, 22);
			this.lblInstruction2.Text = "hour(s), at";
			// 
			// txtMinutes
			// 
			this.txtMinutes.Font = new System.Drawing.Font("Nina", 9.75F, System.Drawing.FontStyle.Regular);
			this.txtMinutes.Location = new System.Drawing.Point(8, 112);
			this.txtMinutes.Size = new System.Drawing.Size(152, 23);
			this.txtMinutes.Text = "";
			this.txtMinutes.GotFocus += new System.EventHandler(this.txtMinutes_GotFocus);
			// 
			// lblInstruction3
			// 
			this.lblInstruction3.Font = new System.Drawing.Font("Nina", 9.75F, System.Drawing.FontStyle.Regular);
			this.lblInstruction3.Location = new System.Drawing.Point(8, 144);
			this.lblInstruction3.Size = new System.Drawing.Size(152, 22);
			this.lblInstruction3.Text = "minute(s) past the hour";
			// 
			// chkStartSmartRss
			// 
			this.chkStartSmartRss.Location = new System.Drawing.Point(8, 185);
			this.chkStartSmartRss.Size = new System.Drawing.Size(16, 24);
			this.chkStartSmartRss.Click += new System.EventHandler(this.chkStartSmartRss_Click);
			this.chkStartSmartRss.GotFocus += new System.EventHandler(this.chkStartSmartRss_GotFocus);
			// 
			// lblInstruction4
			// 
			this.lblInstruction4.Font = new System.Drawing.Font("Nina", 9.75F, System.Drawing.FontStyle.Regular);
			this.lblInstruction4.Location = new System.Drawing.Point(32, 184);
			this.lblInstruction4.Size = new System.Drawing.Size(152, 22);
			this.lblInstruction4.Text = "and if SmartRss is not running, start it at (HH:mm)";
			// 
			// txtStartTimeH
			// 
			this.txtStartTimeH.Font = new System.Drawing.Font("Nina", 9.75F, System.Drawing.FontStyle.Regular);
			this.txtStartTimeH.Location = new System.Drawing.Point(8, 216);
			this.txtStartTimeH.Size = new System.Drawing.Size(32, 23);
			this.txtStartTimeH.Text = "";
			this.txtStartTimeH.GotFocus += new System.EventHandler(this.txtStartTime_GotFocus);
			// 
			// label1
			// 
			this.label1.Location = new System.Drawing.Point(48, 216);
			this.label1.Size = new System.Drawing.Size(16, 24);
			this.label1.Text = ":";
			this.label1.TextAlign = System.Drawing.ContentAlignment.TopRight;
			// 
			// txtStartTimeM
			// 
			this.txtStartTimeM.Font = new System.Drawing.Font("Nina", 9.75F, System.Drawing.FontStyle.Regular);
			this.txtStartTimeM.Location = new System.Drawing.Point(72, 216);
			this.txtStartTimeM.Size = new System.Drawing.Size(32, 23);
			this.txtStartTimeM.Text = "";
			this.txtStartTimeM.GotFocus += new System.EventHandler(this.txtStartTimeM_GotFocus);
			// 
			// vs
			// 
			this.vs.Location = new System.Drawing.Point(184, 0);
			this.vs.Maximum = 91;
			this.vs.Size = new System.Drawing.Size(6, 100);
			// 
			// mainMenu1
			// 
			this.mainMenu1.MenuItems.Add(this.mnuDone);
			this.mainMenu1.MenuItems.Add(this.mnuCancel);
			// 
			// mnuDone
			// 
			this.mnuDone.Text = "Done";
			this.mnuDone.Click += new System.EventHandler(this.mnuDone_Click);
			// 
			// mnuCancel
			// 
			this.mnuCancel.Text = "Cancel";
			this.mnuCancel.Click += new System.EventHandler(this.mnuCancel_Click);

			this.ClientSize = new System.Drawing.Size(194, 304);
			this.ControlBox = false;
			this.Controls.Add(this.vs);
			this.Controls.Add(this.panel1);
			this.Font = new System.Drawing.Font("Nina", 9.75F, System.Drawing.FontStyle.Regular);
			this.Menu = this.mainMenu1;
			this.Text = "SmartRss Schedules";
		}

		/// <summary>
		/// Layout the controls on this form
		/// and fill them from the configuration.
		/// </summary>
		private void LayoutControls()
		{
			// Used only for measuring label text, and disposed once the layout is finished.
			Graphics g = this.CreateGraphics();

			// Vertical Scroll Bar
			this.vs.Left = this.ClientRectangle.Right - this.vs.Width;
			this.vs.Height = this.ClientSize.Height;
			
			//panel1
			this.panel1.Bounds = new Rectangle(0, 0, this.ClientSize.Width-this.vs.Width, this.ClientSize.Height);
				
			// Each label stretches to 5 px short of the panel edge, and its height is the measured
			// wrapped-text height plus 2, so controls below move down when the text wraps.
			this.lblInstruction1.Width = this.panel1.Right - this.lblInstruction1.Left - 5;
			SizeF labelsize = Helper.MeasureStringExtend(g, this.lblInstruction1.Text, this.Font, this.lblInstruction1.Width);
			this.lblInstruction1.Height = (int)labelsize.Height+2;

			this.comboEveryHour.Top	= this.lblInstruction1.Bottom + 3;
			this.comboEveryHour.Width = this.panel1.Right - this.comboEveryHour.Left - 5;

			this.lblInstruction2.Top = this.comboEveryHour.Bottom + 3;
			this.lblInstruction2.Width = this.panel1.Right - this.lblInstruction2.Left - 5;
			labelsize = Helper.MeasureStringExtend(g, this.lblInstruction2.Text, this.Font, this.lblInstruction2.Width);
			this.lblInstruction2.Height = (int)labelsize.Height+2;
			
			this.txtMinutes.Top	= this.lblInstruction2.Bottom + 3;
			this.txtMinutes.Width = this.panel1.Right - this.txtMinutes.Left - 5;
			
			this.lblInstruction3.Top = this.txtMinutes.Bottom + 3;
			this.lblInstruction3.Width = this.panel1.Right - this.lblInstruction3.Left - 5;
			labelsize = Helper.MeasureStringExtend(g, this.lblInstruction3.Text, this.Font, this.lblInstruction3.Width);
			this.lblInstruction3.Height = (int)labelsize.Height+2;

			this.chkStartSmartRss.Top = this.lblInstruction3.Bottom + 3;
			this.lblInstruction4.Top = this.chkStartSmartRss.Top;
			this.lblInstruction4.Width = this.panel1.Right - this.lblInstruction4.Left - 5;
			labelsize = Helper.MeasureStringExtend(g, this.lblInstruction4.Text, this.Font, this.lblInstruction4.Width);
			this.lblInstruction4.Height = (int)labelsize.Height+2;
			
			this.txtStartTimeH.Top = this.lblInstruction4.Bottom + 3;
			this.txtStartTimeM.Top = this.lblInstruction4.Bottom + 3;
			this.label1.Top = this.lblInstruction4.Bottom + 3;
						
			// The panel ends 15 px below the last row. The scroll range is the overflow plus 5, so
			// a 400 px panel in a 300 px client area gives a maximum of 105.
			this.panel1.Height = this.txtStartTimeH.Bottom + 15;
			this.vs.Minimum = 0;
			this.vs.Maximum = this.panel1.Height - this.ClientSize.Height + 5;

			g.Dispose();

			//Initial setting UI
			this.chkUseSchedule.Checked = this._config.UseSchedule;
			// The combo holds the strings "1" to "6", so the hour is selected by its string form
			// and matches only a stored hour in that range.
			this.comboEveryHour.SelectedItem = this._config.ScheduleHour.ToString();
			this.txtMinutes.Text = this._config.ScheduleMinute.ToString();
			
			this.chkStartSmartRss.Checked = this._config.StartApp;
			// The stored start time is split into a two-digit hour box and a two-digit minute box.
			DateTime dt = Helper.ParseDateTime(_config.StartAppTime);
			this.txtStartTimeH.Text = dt.ToString("HH");
			this.txtStartTimeM.Text = dt.ToString("mm");

			// All schedule fields follow the master checkbox, both at load time here and in
			// chkUseSchedule_Click.
			this.comboEveryHour.Enabled = this.chkUseSchedule.Checked;
			this.txtMinutes.Enabled = this.chkUseSchedule.Checked;
			this.chkStartSmartRss.Enabled = this.chkUseSchedule.Checked;
			this.txtStartTimeH.Enabled = this.chkUseSchedule.Checked;
			this.txtStartTimeM.Enabled = this.chkUseSchedule.Checked;

			// Switches these boxes to numeric input, matching the integer parsing done in
			// ValidateFields.
			WinApi.SetInputMode(txtMinutes, InputMode.Numbers);
			WinApi.SetInputMode(txtStartTimeH, InputMode.Numbers);
			WinApi.SetInputMode(txtStartTimeM, InputMode.Numbers);
			this.chkUseSchedule.Focus();
		}
		
		private void mnuDone_Click(object sender, System.EventArgs e)
		{
			// Set only once validation passes, so the form stays open when validation fails.
			if (ValidateFields())
			{
				this.DialogResult = DialogResult.OK;
				SetupSchedule();
				Close();
			}
		}

		private void mnuCancel_Click(object sender, System.EventArgs e)
		{
			this.DialogResult = DialogResult.Cancel;
			Close();
		}

		private void chkUseSchedule_Click(object sender, EventArgs e)
		{
			this.comboEveryHour.Enabled = this.chkUseSchedule.Checked;
			this.txtMinutes.Enabled = this.chkUseSchedule.Checked;
			this.chkStartSmartRss.Enabled = this.chkUseSchedule.Checked;
			this.txtStartTimeH.Enabled = this.chkUseSchedule.Checked;
			this.txtStartTimeM.Enabled = this.chkUseSchedule.Checked;
		}

		private void chkStartSmartRss_Click(object sender, EventArgs e)
		{
			// Only the start-time boxes depend on this checkbox; the interval fields stay as they
			// are.
			this.txtStartTimeH.Enabled = this.chkStartSmartRss.Checked;
			this.txtStartTimeM.Enabled = this.chkStartSmartRss.Checked;
		}
		
		private void chkUseSchedule_GotFocus(object sender, System.EventArgs e)
		{
			// The same control is passed as both the top and the bottom of the area that must be
			// visible.
			SetScrollPosition(sender, sender);
		}

		private void comboEveryHour_GotFocus(object sender, System.EventArgs e)
		{
			SetScrollPosition(sender, sender);
		}

		private void chkStartSmartRss_GotFocus(object sender, System.EventArgs e)
		{
			SetScrollPosition(sender, sender);
		}

		private void txtStartTime_GotFocus(object sender, System.EventArgs e)
		{
			SetScrollPosition(sender, sender);
		}

		private void txtMinutes_GotFocus(object sender, System.EventArgs e)
		{
			SetScrollPosition(sender, sender);
		}

		private void txtStartTimeM_GotFocus(object sender, System.EventArgs e)
		{
			SetScrollPosition(sender, sender);
		}

		private void SetScrollPosition(object topSender, object bottomSender)
		{
			int topCtlY = ((Control)topSender).Top;
			int bottomCtlY = ((Control)bottomSender).Bottom;
			int ctlHeight = bottomCtlY - topCtlY;
			int iScrollValue = this.vs.Value;
			
			// If the control already lies between the scroll offset and the client height, nothing
			// moves. For example, with offset 0 and height 200, a box spanning 112 to 135 returns
			// here.
			if (iScrollValue < topCtlY)
			{
				if (bottomCtlY < iScrollValue + this.ClientSize.Height)
				{
					return;
				}
			}
			
			if (bottomCtlY < iScrollValue + ctlHeight)
			{
				this.vs.Value = topCtlY;
			}
			
			// A control below the view is scrolled so its bottom sits 5 px above the client edge.
			// A box spanning 216 to 239 with height 200 gives Value 239 - 200 + 5 = 44 and panel
			// Top -44.
			if (bottomCtlY > iScrollValue + this.ClientSize.Height)
			{
				this.vs.Value = bottomCtlY - this.ClientSize.Height + 5;
			}
			
			this.panel1.Top = -this.vs.Value;
		}
		
		private bool ValidateFields()
		{
			// -1 stands for text that cannot be parsed, because int.Parse throws and the empty
			// catch leaves the sentinel in place, so such text fails the range test.
			int tryParseInt = -1;
			try
			{
				tryParseInt = int.Parse(this.txtMinutes.Text.Trim());
			}
			catch{}
			
			if (tryParseInt < 0 || tryParseInt > 59)
			{
				// With the schedule off, a bad value is not reported; the box is reset to the
				// stored value instead.
				if (chkUseSchedule.Checked)
				{
					string msg = "Minute value must be between 0 and 59.";
					msg = Helper.GetLocalizedString("msgMinuteOutRange", _config.Lang, msg, this._resManager);
					Helper.ErrorMsg(msg, "SmartRss");
					this.txtMinutes.Focus();
					return false;
				}
				else
				{
					this.txtMinutes.Text = this._config.ScheduleMinute.ToString();
				}
			}
			// Supplies the fallback hour and minute when the start-time boxes are invalid and the
			// schedule is off.
			DateTime dt = Helper.ParseDateTime(_config.StartAppTime);
			int iHour = -1;
			int iMinute = -1;
			try
			{
				iHour = int.Parse(this.txtStartTimeH.Text.Trim());
			}
			catch{}
			
			if (iHour < 0 || iHour > 23)
			{
				if (chkUseSchedule.Checked)
				{
					string msg = "Hour value must be between 0 and 23.";
					msg = Helper.GetLocalizedString("msgHourOutRange", this._config.Lang, msg, this._resManager);
					Helper.ErrorMsg(msg, "SmartRss");
					this.txtStartTimeH.Focus();
					return false;
				}
				else
				{
					this.txtStartTimeH.Text = dt.ToString("HH");
				}
			}

			try
			{
				iMinute = int.Parse(this.txtStartTimeM.Text.Trim());
			}
			catch{}

			if (iMinute < 0 || iMinute > 59)
			{
				if (chkUseSchedule.Checked)
				{
					string msg = "Minute value must be between 0 and 59.";
					msg = Helper.GetLocalizedString("msgMinuteOutRange", _config.Lang, msg, this._resManager);
					Helper.ErrorMsg(msg, "SmartRss");
					this.txtStartTimeM.Focus();
					return false;
				}
				else
				{
					this.txtStartTimeM.Text = dt.ToString("mm");
				}
			}

			// Reached only when every box holds a value in range, or has been reset to a stored
			// one.
			return true;
		}

		private void SetupSchedule()
		{
			this._config.UseSchedule = this.chkUseSchedule.Checked;
			this._config.StartApp = this.chkStartSmartRss.Checked;

			// The interval and start time are stored only when the schedule is on. The checkbox
			// flags themselves are always stored.
			if (chkUseSchedule.Checked)
			{
				// Without a selection in the combo the stored hour is kept.
				if (this.comboEveryHour.SelectedItem != null)
				{
					this._config.ScheduleHour = int.Parse((string)this.comboEveryHour.SelectedItem);
				}
				this._config.ScheduleMinute = int.Parse(this.txtMinutes.Text.Trim());
				// The trimmed text is joined without padding, so entries of 7 and 5 are stored as
				// "7:5".
				this._config.StartAppTime = this.txtStartTimeH.Text.Trim() + ":" + this.txtStartTimeM.Text.Trim();
			}

			// Saves the config even when the schedule is off, so the unchecked flags are persisted
			// too.
			this._config.SaveConfigToFile();
		}
	}
}
