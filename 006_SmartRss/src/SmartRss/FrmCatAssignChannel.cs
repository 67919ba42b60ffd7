/*
 * Moves a channel into a category: one combo lists every channel title in Feeds2 order, and a text
 * box laid over a second combo holds the target category name. Assign writes that name into the
 * selected channel and saves the feed list to file at once. Combo positions map directly to Feeds2
 * indices. The "Un-Categorized" category is kept out of the list and is shown as an empty choice.
 * The constructor fills the controls, lays them out, and then preselects the caller's channel and
 * category; Dirty becomes true after any successful assignment.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using System.Resources;

namespace SmartRss
{
	/// <summary>
	/// Summary description for FrmCatAssignChannel.
	/// </summary>
	public class FrmCatAssignChannel : System.Windows.Forms.Form
	{
		private System.Windows.Forms.MainMenu mainMenu1;
		private System.Windows.Forms.MenuItem mnuDone;
		private SmartRss.Feeds2 _feeds2;
		private System.Windows.Forms.MenuItem mnuAssign;
		private System.Windows.Forms.ComboBox comboChannels;
		private System.Windows.Forms.TextBox txtCatName;
		private System.Windows.Forms.ComboBox comboCategoryList;
		private System.Windows.Forms.Label lblChannel;
		private System.Windows.Forms.Label lblCurrentCat;
		private System.Windows.Forms.Label lblInstruction;
	
		private SmartRssConfig _config;
		private ResourceManager _resManager;
		/// <summary>
		/// Set true by AssignCategory; stays true for the life of the form.
		/// </summary>
		private bool _dirty = false;
		
		/// ---------------------------------------------------------------------
		/// <summary>
		/// Dirty
		/// </summary>
		/// ---------------------------------------------------------------------
		public bool Dirty
		{
			get
			{ 
				return _dirty; 
			}
			set 
			{
				_dirty = value;
			}
		}				

		/// ---------------------------------------------------------------------
		/// <summary>
		/// FrmCatAssignChannel
		/// </summary>
		/// ---------------------------------------------------------------------
		public FrmCatAssignChannel(
			Feeds2 pFeeds2,  
			SmartRssConfig pConfig,
			ResourceManager pResManager, 
			string pCurrentChannelUrl,
			string pCurrentCatName
			)
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();
			_feeds2 = pFeeds2;
			_config = pConfig;
			_resManager = pResManager;
			Helper.TranslateForm(this, _resManager, _config.Lang);
			// Selecting index 0 inside LoadChannels fires comboChannels_SelectedIndexChanged, so
			// lblCurrentCat already shows the first channel's category before FindCurrentChannel
			// may change it.
			LoadChannels();
			LoadCategoryList();
			if (comboCategoryList.Items.Count > 0)
			{
				// This fires comboCategoryList_SelectedIndexChanged, which copies the first
				// category name into txtCatName.
				comboCategoryList.SelectedIndex = 0;
			}
			if (_feeds2.Count == 0)
			{
				// With no channels, Assign is disabled; AssignCategory also returns early whenever
				// no channel is selected.
				mnuAssign.Enabled = false;
			}
			
			LayOutControls();
			// A null URL, or one that matches no channel, leaves the first channel selected.
			FindCurrentChannel(pCurrentChannelUrl);
			// With no match the category selection is left unchanged; "Un-Categorized" never
			// matches, because LoadCategoryList leaves it out.
			FindCurrentCategory(pCurrentCatName);
			// This tests the selected channel's category shown in the label, not pCurrentCatName;
			// setting index -1 also fires the handler, which clears the text box again.
			if (lblCurrentCat.Text == "Un-Categorized")
			{
				txtCatName.Text = "";
				comboCategoryList.SelectedIndex = -1;
			}
			txtCatName.Focus();			
		}

		/// ---------------------------------------------------------------------
		/// <summary>
		/// Dispose
		/// </summary>
		/// ---------------------------------------------------------------------
		protected override void Dispose( bool disposing )
		{
			base.Dispose( disposing );
		}
		
		#region InitializeComponent
		/// ---------------------------------------------------------------------
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		/// ---------------------------------------------------------------------
		private void InitializeComponent()
		{
			this.comboCategoryList = new System.Windows.Forms.ComboBox();
			this.lblChannel = new System.Windows.Forms.Label();
			this.mainMenu1 = new System.Windows.Forms.MainMenu();
			this.mnuDone = new System.Windows.Forms.MenuItem();
			this.mnuAssign = new System.Windows.Forms.MenuItem();
			this.comboChannels = new System.Windows.Forms.ComboBox();
			this.lblCurrentCat = new System.Windows.Forms.Label();
			this.lblInstruction = new System.Windows.Forms.Label();
			this.txtCatName = new System.Windows.Forms.TextBox();
			// 
			// comboCategoryList
			//
			this.comboCategoryList.Font = new System.Drawing.Font("Nina", 9.75F, System.Drawing.FontStyle.Regular);
			this.comboCategoryList.Location = new System.Drawing.Point(8, 160);
			this.comboCategoryList.Size = new System.Drawing.Size(152, 24);
			this.comboCategoryList.SelectedIndexChanged += new System.EventHandler(this.comboCategoryList_SelectedIndexChanged);
			// 
			// lblChannel
			// 
			this.lblChannel.Font = new System.Drawing.Font("Nina", 9.75F, System.Drawing.FontStyle.Regular);
			this.lblChannel.Location = new System.Drawing.Point(8, 0);
			this.lblChannel.Size = new System.Drawing.Size(152, 22);
			this.lblChannel.Text = "Channel:";
			// 
			// mainMenu1
			// 
			this.mainMenu1.MenuItems.Add(this.mnuDone);
			this.mainMenu1.MenuItems.Add(this.mnuAssign);
			// 
			// mnuDone
			// 
			this.mnuDone.Text = "Done";
			this.mnuDone.Click += new System.EventHandler(this.mnuDone_Click);
			// 
			// mnuAssign
			// 
			this.mnuAssign.Text = "Assign";
			this.mnuAssign.Click += new System.EventHandler(this.mnuAssign_Click);
			// 
			// comboChannels
			// 
			this.comboChannels.Font = new System.Drawing.Font("Nina", 9.75F, System.Drawing.FontStyle.Regular);
			this.comboChannels.Location = new System.Drawing.Point(8, 24);
			this.comboChannels.Size = new System.Drawing.Size(152, 24);
			this.comboChannels.SelectedIndexChanged += new System.EventHandler(this.comboChannels_SelectedIndexChanged);
			// 
			// lblCurrentCat
			// 
			this.lblCurrentCat.Font = new System.Drawing.Font("Nina", 9.75F, System.Drawing.FontStyle.Regular);
			this.lblCurrentCat.Location = new System.Drawing.Point(8, 104);
			this.lblCurrentCat.Size = new System.Drawing.Size(152, 22);
			// 
			// lblInstruction
			// 
			this.lblInstruction.Font = new System.Drawing.Font("Nina", 9.75F, System.Drawing.FontStyle.Regular);
			this.lblInstruction.Location = new System.Drawing.Point(8, 56);
			this.lblInstruction.Size = new System.Drawing.Size(152, 40);
			this.lblInstruction.Text = "Type new catgegory name or press \"Enter\" to choose one:";
			// 
			// txtCatName
			// 
			this.txtCatName.Font = new System.Drawing.Font("Nina", 9.75F, System.Drawing.FontStyle.Regular);
			this.txtCatName.Location = new System.Drawing.Point(8, 136);
			this.txtCatName.Size = new System.Drawing.Size(152, 23);
			this.txtCatName.Text = "";
			this.txtCatName.KeyDown += new System.Windows.Forms.KeyEventHandler(this.txtCatName_KeyDown);
			// 
			// FrmCatAssignChannel
			// 
			this.ClientSize = new System.Drawing.Size(178, 224);
			this.ControlBox = false;
			this.Controls.Add(this.lblChannel);
			this.Controls.Add(this.comboChannels);
			this.Controls.Add(this.lblCurrentCat);
			this.Controls.Add(this.lblInstruction);
			this.Controls.Add(this.txtCatName);
			this.Controls.Add(this.comboCategoryList);
			this.Font = new System.Drawing.Font("Nina", 9.75F, System.Drawing.FontStyle.Regular);
			this.Menu = this.mainMenu1;
			this.Text = "SmartRss";
			this.KeyDown += new System.Windows.Forms.KeyEventHandler(this.txtCatName_KeyDown);

		}
		#endregion

		#region mnuDone_Click
		/// ---------------------------------------------------------------------
		/// <summary>
		/// mnuDone_Click
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		/// ---------------------------------------------------------------------
		private void mnuDone_Click(object sender, System.EventArgs e)
		{
			this.Close();
		}

		/// ---------------------------------------------------------------------
		/// <summary>
		/// comboCategoryList_SelectedIndexChanged
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		/// ---------------------------------------------------------------------
		private void comboCategoryList_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			int i = comboCategoryList.SelectedIndex;
			if (i >= 0)
			{
				// Picking from the drop-down replaces whatever was typed.
				txtCatName.Text = (string)comboCategoryList.SelectedItem;
			}
			else
			{
				txtCatName.Text = "";
			}
		}

		/// ---------------------------------------------------------------------
		/// <summary>
		/// comboChannels_SelectedIndexChanged
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		/// ---------------------------------------------------------------------
		private void comboChannels_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			int i = comboChannels.SelectedIndex;
			if (i >= 0)
			{
				// Index i is valid in _feeds2 because LoadChannels adds titles in Feeds2 order,
				// one per channel.
				lblCurrentCat.Text = _feeds2[i].Category;
			}
			else
			{
				lblCurrentCat.Text = "";
			}

		}

		/// ---------------------------------------------------------------------
		/// <summary>
		/// mnuAssign_Click
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		/// ---------------------------------------------------------------------
		private void mnuAssign_Click(object sender, System.EventArgs e)
		{
			AssignCategory();
		}

		/// ---------------------------------------------------------------------
		/// <summary>
		/// txtCatName_KeyDown
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		/// ---------------------------------------------------------------------
		private void txtCatName_KeyDown(object sender, System.Windows.Forms.KeyEventArgs e)
		{
			switch (e.KeyCode)
			{
				case Keys.Enter:
					// Enter opens the category drop-down; this handler is also attached to the
					// form's own KeyDown.
					WinApi.ShowDropDown(comboCategoryList);
					break;
			}
		}
		#endregion

		/// ---------------------------------------------------------------------
		/// <summary>
		/// AssignCategory
		/// </summary>
		/// ---------------------------------------------------------------------
		private void AssignCategory()
		{
			if (comboChannels.SelectedIndex < 0)
			{
				return;
			}
			string newName = txtCatName.Text.Trim();
			// Trimming makes a whitespace-only name count as empty, which shows the message looked
			// up by the key "msgTypeCatName" and assigns nothing.
			if (newName == "")
			{
				string msg = "Please type in a new category name or select one from the list.";
				msg = Helper.GetLocalizedString("msgTypeCatName", _config.Lang, msg, _resManager);
				Helper.ErrorMsg(msg, "SmartRss");
				return;
			}
			//set category for channel
			_feeds2[comboChannels.SelectedIndex].Category = txtCatName.Text.Trim();
			//save feeds2.xml
			_feeds2.ToFile();
			// update label
			lblCurrentCat.Text = newName;
			//refresh category list, if new category
			ReLoadCategoryListIfNotFound(newName);
			//set flag
			this._dirty = true;
		}
		
		/// ---------------------------------------------------------------------
		/// <summary>
		/// LoadChannels
		/// </summary>
		/// ---------------------------------------------------------------------
		private void LoadChannels()
		{
			comboChannels.Items.Clear();
			for (int i = 0; i < _feeds2.Count; i++)			
			{
				// Adding in index order keeps each combo position equal to its Feeds2 index, which
				// the handlers above rely on.
				comboChannels.Items.Add(_feeds2.Items[i].Title);
			}
			if (comboChannels.Items.Count > 0)
			{
				comboChannels.SelectedIndex = 0;
			}
		}

		/// ---------------------------------------------------------------------
		/// <summary>
		/// LoadCategoryList
		/// </summary>
		/// ---------------------------------------------------------------------
		private void LoadCategoryList()
		{
			comboCategoryList.Items.Clear();
			for (int i = 0; i < _feeds2.Categories.Count; i++)			
			{
				string catName = _feeds2.Categories[i].CategoryName;
				// Excluding this name means a channel cannot be moved back to "Un-Categorized" by
				// picking it from the list.
				if (catName != "Un-Categorized")
				{
					comboCategoryList.Items.Add(catName);
				}
			}
		}

		/// ---------------------------------------------------------------------
		/// <summary>
		/// ReLoadCategoryListIfNotFound
		/// </summary>
		/// <param name="pCatName"></param>
		/// ---------------------------------------------------------------------
		private void ReLoadCategoryListIfNotFound(string pCatName)
		{
			//return if found
			for(int i = 0; i < comboCategoryList.Items.Count; i++)
			{
				// Matching is exact and case-sensitive, so "news" and "News" count as different
				// names.
				if (pCatName == (string)comboCategoryList.Items[i])
				{
					return;
				}
			}
			//else load category, seek for idx and set focus
			LoadCategoryList();
			// After the reload, the new name is selected only if Feeds2.Categories now contains
			// it; otherwise the selection is left as it was.
			for(int i = 0; i < comboCategoryList.Items.Count; i++)
			{
				if (pCatName == (string)comboCategoryList.Items[i])
				{
					comboCategoryList.SelectedIndex = i;
					return;
				}
			}
		}
		
		/// ---------------------------------------------------------------------
		/// <summary>
		/// LayOutControls
		/// </summary>
		/// ---------------------------------------------------------------------
		private void LayOutControls()
		{
			// Stacks the controls top to bottom and overrides the designer positions; for example,
			// lblChannel at Top 0 with height 22 puts comboChannels at Top 25.
			comboChannels.Top = lblChannel.Bottom + 3;
			lblCurrentCat.Top = comboChannels.Bottom + 3;
			lblInstruction.Top = lblCurrentCat.Bottom + 10;
			comboCategoryList.Top = lblInstruction.Bottom + 3;
			// The text box is laid over the category combo at the same position and height.
			txtCatName.Top = comboCategoryList.Top;
			txtCatName.Left = comboCategoryList.Left;
			txtCatName.Height = comboCategoryList.Height;
			// Making it 28 pixels narrower leaves the combo's rightmost 28 pixels uncovered; a
			// 152-pixel combo gives a 124-pixel text box.
			txtCatName.Width = comboCategoryList.Width - 28;
		}

		/// ---------------------------------------------------------------------
		/// <summary>
		/// FindCurrentChannel
		/// </summary>
		/// <param name="pChannelUrl"></param>
		/// ---------------------------------------------------------------------
		private void FindCurrentChannel(string pChannelUrl)
		{
			if (pChannelUrl == null)
			{
				return;
			}
			for (int i = 0; i < _feeds2.Count; i++)			
			{
				// Channels are matched by exact URL, and the first match wins.
				if (_feeds2[i].ChannelUrl == pChannelUrl)
				{
					comboChannels.SelectedIndex = i;
					return;
				}
			}
		}
		
		/// ---------------------------------------------------------------------
		/// <summary>
		/// FindCurrentCategory
		/// </summary>
		/// <param name="pCatName"></param>
		/// ---------------------------------------------------------------------
		private void FindCurrentCategory(string pCatName)
		{
			for (int i = 0; i < comboCategoryList.Items.Count; i++)			
			{
				if (pCatName == (string)comboCategoryList.Items[i])
				{
					comboCategoryList.SelectedIndex = i;
					return;
				}
			}
		}
		
		
	}
}
