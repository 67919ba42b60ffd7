/*
 * Collects one feed address, or an OPML file path or address, and hands the resulting channel
 * links to a RetrieveFeeds dialog run against the existing Feeds2. Action decides the path: "add"
 * and "edit" build a single ChannelLink from the typed text, while "importfile" and "importweb"
 * read a list with OpmlReader. The import menu handlers only switch Action and fill the text box;
 * Go starts the work. Dirty accumulates across Go presses so the caller can tell whether stored
 * feeds changed. newChannelLinks and urlStr are static, so their values are shared by every
 * instance of the form.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using System.Resources;
using MilaRa.Windows.Forms;

namespace SmartRss
{
	public class FrmAddFeed : System.Windows.Forms.Form
	{
		private System.Windows.Forms.TextBox txtUrl;
		private System.Windows.Forms.MainMenu mainMenu1;
		private System.Windows.Forms.Label label1;

		private static ChannelLinkCollection newChannelLinks;
		private Feeds2 _oldFeeds2 ;
		private System.Windows.Forms.MenuItem mnuGo;
		private System.Windows.Forms.MenuItem mnuMenu;
        private SmartRssConfig config = null;
        /// <summary>
        /// One of "add", "edit", "importfile" or "importweb"; the Go switch has cases for only
        /// these four.
        /// </summary>
        private string _action = "add";
        /// <summary>
        /// Index into _oldFeeds2 of the channel being edited; it is read only when Action is
        /// "edit".
        /// </summary>
        private int _editChannelIndex = 0;
        private ResourceManager _resManager;
        private System.Windows.Forms.Label label2;
        private string currentLang;

		/// <summary>
		/// Set when a Go run reported a change or an edit replaced an entry; this form never sets
		/// it back to false.
		/// </summary>
		private bool _dirty = false;

        private static string urlStr = string.Empty;

        #region Properties
        public string Action
        {
            set
            {
                _action = value;
            }
            get
            {
                return _action;
            }
        }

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

        public int EditChannelIndex
        {
            set
            {
                _editChannelIndex = value;
            }
            get
            {
                return _editChannelIndex;
            }
        }

        public string Url
        {
            set
            {
                txtUrl.Text = value;
            }
            get
            {
                return txtUrl.Text;
            }
        }

        #endregion 

        /// <summary>
        /// An empty config language falls back to "en", which also becomes the suffix of every
        /// resource key looked up here, as in "msgAddChannel.en". Titles use the English text when
        /// GetString returns null. In edit mode the box starts with the current address of
        /// oldFeeds2[editChannelIndex]. Any action other than "add" or "edit" titles the form
        /// "SmartRss".
        /// </summary>
        public FrmAddFeed(string action, Feeds2 oldFeeds2, int editChannelIndex,
            SmartRssConfig c, ResourceManager pResManager)
		{
            InitializeComponent();

            config = c;
            _resManager = pResManager;
            if (c.Lang == "")
            {
                currentLang = "en";
            }
            else
            {
                currentLang = c.Lang;
            }
            Helper.TranslateForm(this, _resManager, currentLang);

            label1.Font = this.Font;
            label1.Text = "Rss Url/File Name:";
            LayoutControls();

            Action = action;
            if (action == "add")
            {
                string title = "Add Channel";
                string resTitle = _resManager.GetString("msgAddChannel." + currentLang);
                if (resTitle != null)
                {
                    title = resTitle;
                }
                this.Text = title;
            }
            else if (action == "edit")
            {
                string title = "Edit Channel";
                string resTitle;
                resTitle = _resManager.GetString("msgEditChannel." + currentLang);
                if (resTitle != null)
                {
                    title = resTitle;
                }
                this.Text = title;
                txtUrl.Text = oldFeeds2[editChannelIndex].ChannelUrl;
            }
            else
            {
                this.Text = "SmartRss";
            }

            _oldFeeds2 = oldFeeds2;
            EditChannelIndex = editChannelIndex;
		}

		protected override void Dispose( bool disposing )
		{
			base.Dispose( disposing );
		}

        private void InitializeComponent()
        {
            this.label1 = new System.Windows.Forms.Label();
            this.txtUrl = new System.Windows.Forms.TextBox();
            this.mainMenu1 = new System.Windows.Forms.MainMenu();
            this.mnuGo = new System.Windows.Forms.MenuItem();
            this.mnuMenu = new System.Windows.Forms.MenuItem();
            this.label2 = new System.Windows.Forms.Label();
            // 
            // label1
            // 
            this.label1.Font = new System.Drawing.Font("Nina", 11.25F, System.Drawing.FontStyle.Regular);
            this.label1.Location = new System.Drawing.Point(24, 8);
            this.label1.Size = new System.Drawing.Size(136, 22);
            this.label1.Text = "Rss Url/File Name:";
            // 
            // txtUrl
            // 
            this.txtUrl.Location = new System.Drawing.Point(16, 32);
            this.txtUrl.Size = new System.Drawing.Size(152, 25);
            this.txtUrl.Text = "http://";
            // 
            // mainMenu1
            // 
            this.mainMenu1.MenuItems.Add(this.mnuGo);
            this.mainMenu1.MenuItems.Add(this.mnuMenu);
            // 
            // mnuGo
            // 
            this.mnuGo.Text = "Go";
            this.mnuGo.Click += new System.EventHandler(this.menuItem1_Click);
            // 
            // mnuMenu
            // 
            this.mnuMenu.Text = "Done";
            this.mnuMenu.Click += new System.EventHandler(this.mnuMenu_Click);
            // 
            // label2
            // 
            this.label2.Font = new System.Drawing.Font("Nina", 10F, System.Drawing.FontStyle.Regular);
            this.label2.Location = new System.Drawing.Point(16, 72);
            this.label2.Size = new System.Drawing.Size(152, 104);
            // 
            // FrmAddFeed
            // 
            this.ClientSize = new System.Drawing.Size(176, 185);
            this.Controls.Add(this.label2);
            this.Controls.Add(this.txtUrl);
            this.Controls.Add(this.label1);
            this.Font = new System.Drawing.Font("Arial", 9.75F, System.Drawing.FontStyle.Regular);
            this.Menu = this.mainMenu1;
            this.Text = "Add Channel";

        }

		/// <summary>
		/// Widens the label and text box to the form width less 5 pixels on each side. A 240-pixel
		/// form gives controls 230 wide starting at x 5. Tops and heights stay as designed.
		/// </summary>
		private void LayoutControls()
		{
			label1.Bounds = new Rectangle(5, label1.Top, this.Width - 10, label1.Height);
			txtUrl.Bounds = new Rectangle(5, txtUrl.Top, this.Width - 10, txtUrl.Height);
		}

		#region GO
		/// <summary>
		/// Go: validates the text, builds newChannelLinks for the current Action, runs
		/// RetrieveFeeds modally and closes only when it reports no error.
		/// </summary>
		private void menuItem1_Click(object sender, System.EventArgs e)
		{
            switch(Action)
            {
                case ("add")  :
                case ("edit") :
                    {
                        if (txtUrl.Text == "" || txtUrl.Text == "http://")
                        {
                            string msg = "Url cannot be empty.";
                            string resMsg;
                            resMsg = _resManager.GetString("msgUrlCannotEmpty." + currentLang);
                            if (resMsg != null)
                            {
                                msg = resMsg;
                            }                            
                            MessageBox.Show(msg, "SmartRss", MessageBoxButtons.OK,
                                MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1);
                            return;
                        }
                        // urlStr is kept for the address comparison after retrieval.
                        urlStr = txtUrl.Text;
                        ChannelLink channelLink = new ChannelLink();
                        channelLink.ChannelUrl = urlStr;
                        channelLink.Title = urlStr;
                        // An edited channel keeps its category; a new address replaces the old entry below.
                        if (Action == "edit")
                        {
                            channelLink.Category = _oldFeeds2[EditChannelIndex].Category;
                        }

                        newChannelLinks = new ChannelLinkCollection();
                        newChannelLinks.Add(channelLink);
                        break;
                    }
                case ("importfile") :
                case ("importweb") :
                    {
                        if (txtUrl.Text == "" || txtUrl.Text == "http://")
                        {
                            string msg = "Url/File Name cannot be empty.";
                            string resMsg;
                            resMsg = _resManager.GetString("msgUrlFileCannotEmpty." + currentLang);
                            if (resMsg != null)
                            {
                                msg = resMsg;
                            }   
                            MessageBox.Show(msg, "SmartRss", MessageBoxButtons.OK,
                                MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1);
                            return;
                        }

                        // Any exception from opening or reading the OPML source restores the
                        // cursor and shows the exception text after the localized prefix. The form
                        // is left open for another try.
                        try
                        {
                            Cursor.Current = Cursors.WaitCursor;
                            urlStr = txtUrl.Text;
                            OpmlReader opmlReader = new OpmlReader(urlStr);
                            newChannelLinks = opmlReader.Read();
                            Cursor.Current = Cursors.Default;
                        }
                        catch (Exception ex)
                        {
                            Cursor.Current = Cursors.Default;
                            string msg = "The Opml file cannot be retrieved imported - ";
                            string resMsg;
                            resMsg = _resManager.GetString("msgOpmlCannotRetrieve." + currentLang);
                            if (resMsg != null)
                            {
                                msg = resMsg;
                            }   
                            MessageBox.Show(msg + ex.Message, "SmartRss", MessageBoxButtons.OK,
                                MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1);
                            return;
                        }
                        break;
                    }
            }

			// The old entry is captured before retrieval so the address comparison below uses the
			// entry that was being edited.
			ChannelLink edited = (Action == "edit") ? _oldFeeds2[EditChannelIndex] : null;
			RetrieveFeeds rf = new RetrieveFeeds(config, _resManager, 
                newChannelLinks, _oldFeeds2, false);
			rf.ShowDialog();
			// The OR keeps a change from an earlier Go even when this run changed nothing.
			_dirty = _dirty || rf.Dirty;
			bool HasError = rf.HasError;
			rf = null;

			if (HasError == false)
			{
				// Only an edit whose address changed removes the old entry here, writes the feeds
				// file and marks the form dirty. With an unchanged address nothing is removed.
				if (edited != null && edited.ChannelUrl != urlStr)
				{
					_oldFeeds2.RemoveChannelLink(edited);
					_oldFeeds2.ToFile();
					_dirty = true;
				}
                this.Close();
			}
			else
			{
				// On error the form stays open and shows this note, so Go can be pressed again
				// with the same text.
				label2.Text = "The process was aborted or completed with error(s).  You might want try it again later.";
			}
		}
		#endregion

        #region Import OPML
        /// <summary>
        /// Switches to file import and lets the user pick a .opml file, starting in the last folder
        /// used when the config has one. On OK the picked path goes into the box and its folder is
        /// saved to the config at once. The import itself runs on Go.
        /// </summary>
        private void Import_Opml_File_Click(object sender, System.EventArgs e)
        {
            label1.Text = "File Name:";
            Action = "importfile";
            MilaRa.Windows.Forms.FileDialog fd = new MilaRa.Windows.Forms.FileDialog(FileDialogModes.OpenFile, currentLang);
            fd.Filter = "Opml Files|*.opml";
            if (config.LastImportPath != "")
            {
                fd.InitialDir = config.LastImportPath;
            }
            DialogResult dr = fd.ShowDialog();
            if (dr == DialogResult.OK)
            {
                txtUrl.Text = fd.SelectedFileName;
                config.LastImportPath = fd.SelectedPath;
                config.SaveConfigToFile();
            }
        }

        private void Import_Opml_Web_Click(object sender, System.EventArgs e)
        {
            label1.Text = "Opml Url:";
            Action = "importweb";
            txtUrl.Text = "http://";
        }

        /// <summary>
        /// Closes without fetching. Dirty keeps any change an earlier Go made.
        /// </summary>
        private void mnuMenu_Click(object sender, System.EventArgs e)
        {
            Close();
        }
        #endregion

	}
}
