/*
 * Lets the user edit two SmartRss settings, the maximum number of items stored per channel and the
 * data path. The constructor fills the controls from the given config and translates the form into
 * the config's language, using "en" when that language is empty. Pressing Enter in the path box
 * opens a directory picker that starts at the stored path and shows the chosen folder in the box.
 * Done copies both values into the config, saves it to file and closes with OK; Cancel closes
 * without changing the config.
 */
using System;
using System.Resources;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using MilaRa.Windows.Forms;


namespace SmartRss
{
	/// <summary>
	/// Summary description for FrmSettings.
	/// </summary>
	public class FrmSettings : System.Windows.Forms.Form
	{
		private System.Windows.Forms.TextBox txtDataPath;
		private System.Windows.Forms.MainMenu mainMenu1;
		private System.Windows.Forms.ComboBox comboMaxNumber;
		private System.Windows.Forms.MenuItem mnuDone;
		private System.Windows.Forms.MenuItem mnuCancel;
		private System.Windows.Forms.Label lblDataPath;
		private System.Windows.Forms.Label lblMaxItem;
		private ResourceManager _resManager;
		private string currentLang;

		private SmartRssConfig _config;

		public FrmSettings(SmartRssConfig config, ResourceManager pResManager)
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();
			this._config = config;
			this._resManager = pResManager;

			// The combo holds fixed strings, so a stored value not among them, such as 15, gives
			// -1 and leaves nothing selected.
			int itemindex = comboMaxNumber.Items.IndexOf(config.MaxItemsPerChannel.ToString());
			if (itemindex >= 0)
				comboMaxNumber.SelectedIndex = itemindex;

			txtDataPath.Text = config.DataPath;
			this.comboMaxNumber.Focus();

			//language:
			if (config.Lang == "")
			{
				this.currentLang = "en";
			}
			else
			{
				this.currentLang = config.Lang;
			}
			
			Helper.TranslateForm(this, this._resManager, this.currentLang);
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
			this.comboMaxNumber = new System.Windows.Forms.ComboBox();
			this.txtDataPath = new System.Windows.Forms.TextBox();
			this.lblMaxItem = new System.Windows.Forms.Label();
			this.lblDataPath = new System.Windows.Forms.Label();
			this.mainMenu1 = new System.Windows.Forms.MainMenu();
			this.mnuDone = new System.Windows.Forms.MenuItem();
			this.mnuCancel = new System.Windows.Forms.MenuItem();
			// 
			// comboMaxNumber
			// 
			this.comboMaxNumber.Font = new System.Drawing.Font("Nina", 9.75F, System.Drawing.FontStyle.Regular);
			this.comboMaxNumber.Items.Add("5");
			this.comboMaxNumber.Items.Add("10");
			this.comboMaxNumber.Items.Add("20");
			this.comboMaxNumber.Items.Add("25");
			this.comboMaxNumber.Items.Add("30");
			this.comboMaxNumber.Items.Add("50");
			this.comboMaxNumber.Items.Add("100");
			this.comboMaxNumber.Items.Add("150");
			this.comboMaxNumber.Items.Add("200");
			this.comboMaxNumber.Items.Add("500");
			this.comboMaxNumber.Items.Add("1000");
			this.comboMaxNumber.Location = new System.Drawing.Point(8, 56);
			this.comboMaxNumber.Size = new System.Drawing.Size(160, 24);
			// 
			// txtDataPath
			// 
			this.txtDataPath.Font = new System.Drawing.Font("Nina", 9F, System.Drawing.FontStyle.Regular);
			this.txtDataPath.Location = new System.Drawing.Point(8, 120);
			this.txtDataPath.ScrollBars = System.Windows.Forms.ScrollBars.Vertical;
			this.txtDataPath.Size = new System.Drawing.Size(160, 22);
			this.txtDataPath.Text = "";
			this.txtDataPath.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.txtDataPath_KeyPress);
			// 
			// lblMaxItem
			// 
			this.lblMaxItem.Font = new System.Drawing.Font("Nina", 9.75F, System.Drawing.FontStyle.Regular);
			this.lblMaxItem.Location = new System.Drawing.Point(8, 16);
			this.lblMaxItem.Size = new System.Drawing.Size(152, 32);
			this.lblMaxItem.Text = "Max # of items to store per channel:";
			// 
			// lblDataPath
			// 
			this.lblDataPath.Font = new System.Drawing.Font("Nina", 9.75F, System.Drawing.FontStyle.Regular);
			this.lblDataPath.Location = new System.Drawing.Point(8, 96);
			this.lblDataPath.Size = new System.Drawing.Size(160, 16);
			this.lblDataPath.Text = "Data Path:";
			// 
			// mainMenu1
			// 
			this.mainMenu1.MenuItems.Add(this.mnuDone);
			this.mainMenu1.MenuItems.Add(this.mnuCancel);
			// 
			// mnuDone
			// 
			this.mnuDone.Text = "Done";
			this.mnuDone.Click += new System.EventHandler(this.menuItem1_Click);
			// 
			// mnuCancel
			// 
			this.mnuCancel.Text = "Cancel";
			this.mnuCancel.Click += new System.EventHandler(this.menuItem2_Click);
			// 
			// FrmSettings
			// 
			this.ClientSize = new System.Drawing.Size(176, 161);
			this.ControlBox = false;
			this.Controls.Add(this.lblDataPath);
			this.Controls.Add(this.lblMaxItem);
			this.Controls.Add(this.txtDataPath);
			this.Controls.Add(this.comboMaxNumber);
			this.Menu = this.mainMenu1;
			this.Text = "SmartRss Settings";

		}
		#endregion

		private void txtDataPath_KeyPress(object sender, System.Windows.Forms.KeyPressEventArgs e)
		{
			// Only Enter (character 13) opens the picker; any other key is typed as usual.
			if(e.KeyChar != 13)
				return;

			e.Handled = true;


			MilaRa.Windows.Forms.FileDialog dlgFile = new MilaRa.Windows.Forms.FileDialog(FileDialogModes.SelectDirPath, this.currentLang);
			dlgFile.InitialDir = _config.DataPath;
			DialogResult dr = dlgFile.ShowDialog();
			if(dr == DialogResult.OK)
			{
				txtDataPath.Text = dlgFile.SelectedPath;
			}
		}

		private void menuItem2_Click(object sender, System.EventArgs e)
		{
			this.DialogResult = DialogResult.Cancel;
			this.Close();
		}

		private void menuItem1_Click(object sender, System.EventArgs e)
		{
			_config.DataPath = this.txtDataPath.Text;
			// With nothing selected, the previous maximum is kept.
			if (this.comboMaxNumber.SelectedItem != null)
				_config.MaxItemsPerChannel = int.Parse(this.comboMaxNumber.SelectedItem.ToString());
			_config.SaveConfigToFile();

			this.DialogResult = DialogResult.OK;
			this.Close();
		}
	}
}
