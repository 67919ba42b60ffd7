/*
 * Drives the main window of an RSS reader, stacking four views of the same size in the client
 * area: a category list, a channel list, an item list and a web browser. The Show methods switch
 * between them, making one visible and hiding the rest, as the user drills down with Enter and
 * climbs back with the Back menu item. The position is kept as three indexes and a cached channel,
 * clamped into range before use, and two dirty flags decide whether the category and channel lists
 * are rebuilt from feeds2 on their next show. Menu handlers mostly delegate to private methods
 * that open a dialog, change feeds2 or its files, mark views dirty and redisplay. A thread-pool
 * timer fetches news on a schedule and takes a monitor on feeds2 in turn with the UI jobs that
 * change the list, while a second timer re-registers a daily start of the program. Settings live
 * in one shared SmartRssConfig object that dialogs edit in place and that many handlers save.
 */
using System;
using System.Drawing;
using System.Collections;
using System.ComponentModel;
using System.Windows.Forms;
using System.Threading;
using Microsoft.WindowsCE.Forms;
using OpenNETCF.Windows.Forms;


namespace SmartRss
{

	/// <summary>
	/// Smart Rss Viewer
	/// </summary>
	public class mainFrm : System.Windows.Forms.Form
	{


        #region Event Handlers

        /// <summary>
        /// The order matters here. The feed list is read from disk before DoInitFeedCheck tests
        /// whether it is empty. SetupTimers comes last, so the scheduled fetch, which reads feeds2
        /// on another thread, is armed only after the list is loaded and any default channels have
        /// been fetched.
        /// </summary>
        private void mainFrm_Load(object sender, System.EventArgs e)
        {
            FillFeedsViewFromFile();
            DoInitFeedCheck();
            DoVersionCheck();
            SetupTimers();            
        }
        
        private void Feeds_New_Click(object sender, System.EventArgs e)
        {
            AddChannel();
        }

        /// <summary>
        /// Handler for the "All channels" entry. It passes false as the auto-close argument of the
        /// retrieval dialog, while DoInitFeedCheck passes true for its own first fetch.
        /// </summary>
        private void menuItem4_Click(object sender, System.EventArgs e)
        {
            
            GetNewsForAllChannels(false);
			
        }

        /// <summary>
        /// Handler for the "Current channel" entry. GetNewsForChannel works from the channel-list
        /// selection, even when the item list is the visible view.
        /// </summary>
        private void menuItem5_Click(object sender, System.EventArgs e)
        {
            GetNewsForChannel();
        }

        private void Feeds_Delete_Click(object sender, System.EventArgs e)
        {
            deleteChannel();
        }

        private void Feeds_AllRead_Click(object sender, System.EventArgs e)
        {
            MarkSelectedChannelAsRead();
        }

        private void Feeds_Edit_Click(object sender, System.EventArgs e)
        {
            editChannel();
        }

        private void mnuPodcastsSettings_Click(object sender, System.EventArgs e)
        {
            // The podcast settings dialog gets the shared config object and edits it in place. It
            // is disposed right after its modal loop ends, and Focus hands the keyboard back to
            // the main window.
            SmartRss.PodCast.PodcastSetting fPS = new SmartRss.PodCast.PodcastSetting(this._theConfig, this._theResManager);
            fPS.ShowDialog();
            fPS.Dispose();
			// The same notice follows each settings change in this form. It is shown once the
			// dialog closes, whatever button closed it.
			MessageBox.Show("SmartRss demo will not save any setting changes, default settings will be restored on next start up.", "SmartRss", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1);
			base.Focus();
        }

		private void CView_KeyDown(object sender, KeyEventArgs e)
		{
			this.HandleCViewKeys(e.KeyCode);
		}

		private void FView_KeyDown(object sender, KeyEventArgs e)
		{
			this.HandleFViewKeys(e.KeyCode);
		}

		private void Feeds_Exit_Click(object sender, System.EventArgs e)
		{
			// PauseAllJobs decides whether the exit may go ahead. When it returns false the window
			// stays open and the timers keep running. On true the timers are stopped before Exit,
			// so no new timer callback starts after that point, and DoEvents lets pending messages
			// drain first.
			if (this._showManager.PauseAllJobs(false))
			{
				this.StopTimers();
                OpenNETCF.Windows.Forms.ApplicationEx.DoEvents();
				OpenNETCF.Windows.Forms.ApplicationEx.Exit();
			}
		}

        private void browser_Navigated(object sender, OpenNETCF.Windows.Forms.WebBrowserNavigatedEventArgs e)
        {

            // browserHistory never holds more than one entry, because a push happens only when it
            // is empty. NavBack uses that single entry to return from a followed link to the
            // article itself.
            if (this.browserHistory.Count == 0)
            {
                this.browserHistory.Push(true);
            }
        }   

		private void mnuOtherSettings_Click(object sender, System.EventArgs e)
		{
			showSettingDialog();
			base.Focus();
		}

		private void mnuWrapText_Click(object sender, System.EventArgs e)
		{
			// The menu check is toggled first and then copied into the config. The new value is
			// applied to both list views. fViewDirty forces ShowFeeds to rebuild the channel list
			// with the new wrapping; the category list is left as it is.
			this.mnuWrapText.Checked = !this.mnuWrapText.Checked;
			this._theConfig.WrapText = this.mnuWrapText.Checked;
			this._theConfig.SaveConfigToFile();
			MessageBox.Show("SmartRss demo will not save any setting changes, default settings will be restored on next start up.", "SmartRss", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1);
			this.fView.WrapText = this.mnuWrapText.Checked;
			this.cView.WrapText = this.mnuWrapText.Checked;
			fViewDirty = true;
			this.ShowFeedsOrCategories();
		}

		private void mnuEng_Click(object sender, System.EventArgs e)
		{
			// Only the English entry follows the switch with a restart prompt. The two Chinese
			// entries call switchLang alone.
			this.switchLang("en");
			MessageBox.Show("Please exit and restart SmartRss to complete language change.", "SmartRss", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1);
		}

		private void mnuCn_Click(object sender, System.EventArgs e)
		{
			this.switchLang("chs");
		}

		private void mnuTw_Click(object sender, System.EventArgs e)
		{
			this.switchLang("cht");
		}

		/// <summary>
		/// The Podcasts submenu is rebuilt on every popup, so its entries reflect the view and
		/// selection at the moment it opens.
		/// </summary>
		private void mnuPodcasts_Popup(object sender, System.EventArgs e)
		{
			this.SetupPodcastMenu();
		}

		private void mnuItemPlay_Click(object sender, System.EventArgs e)
		{
			this.PlayPodcast();
		}

		private void mnuItemDownload_Click(object sender, System.EventArgs e)
		{
			this.DownloadPodcast();
		}

		private void mnuItemDelete_Click(object sender, System.EventArgs e)
		{
			this.DeletePodcastFile();
		}

		private void mnuPodcastsAll_Click(object sender, System.EventArgs e)
		{
			this.ScanAllChannelForPodcasts();
		}

		private void mnuPodcastsSelected_Click(object sender, System.EventArgs e)
		{
			this.ScanSelectedChannelForPodcasts();
		}

		private void mnuPodcastDownload_Click(object sender, System.EventArgs e)
		{
			this.showPodcastDownloadList();
		}

		private void mnuExportOpml_Click(object sender, System.EventArgs e)
		{
            this.ExportToOpml();
		}

		private void mnuAbout_Click(object sender, System.EventArgs e)
		{
            FrmAbout fAbout = new FrmAbout(this._theConfig, this._theResManager);
            fAbout.ShowDialog();
		}

        private void mnuCatView_Click(object sender, EventArgs e)
        {
            switchViewMode();
        }

        private void mnuCategory_Click(object sender, EventArgs e)
        {
            this.ShowCategoryDlg();
        }

        /// <summary>
        /// Only Enter is handled. It opens the selected category by storing its name and index,
        /// resetting the channel position to the first row, and marking the channel list dirty so
        /// that ShowFeeds rebuilds it for that category.
        /// </summary>
        private void catView_KeyDown(object sender, KeyEventArgs e)
        {
            int index;
            Category cat;
            switch (e.KeyCode)
            {
                
                case Keys.Return:
                    index = this.catView.SelectedIndex;
                    if (index != -1)
                    {
                        cat = (Category)this.catView.Items[index].Tag;
                        this.currentCategory = cat.CategoryName;
                        this.currentCategoryIndex = index;
                        // A new category starts at its first channel. Without this reset, an index
                        // left over from a longer category would be clamped to the last row
                        // instead.
                        this.currentChannelIndex = 0;
                        this.fViewDirty = true;
                        this.ShowFeeds();
                    }
                    break;
            }
            
        }

        private void feeds_update_Popup(object sender, EventArgs e)
        {
            this.SetupGetNewsMenu();
        }

        private void mnuGetNewsCat_Click(object sender, EventArgs e)
        {
            this.GetNewsForSelectedCat();
        }

        private void mnuFeedsBack_Click(object sender, EventArgs e)
        {
            this.NavBack();   
        }

        private void mnuPodcastsSelectedCat_Click(object sender, EventArgs e)
        {
            this.ScanSelectedCatForPodcasts();
        }

        /// <summary>
        /// KeyFilter raises this for keys pressed while the browser has focus. 2 and 5 step to the
        /// previous or next article. The same keys in the channel list step through categories, and
        /// in the item list they step through channels.
        /// </summary>
        private void keyFilter_KeyProc(int key)
        {
            switch (key)
            {
                case (int)Keys.D2:
                    this.MoveToPreviousArticle();
                    break;

                case (int)Keys.D5:
                    this.MoveToNextArticle();
                    break;                
            }
        }

        private void mnuSubscriptions_Popup(object sender, EventArgs e)
        {
            this.SetupSubscriptionsMenu();

        }

        private void menuCategoryAsRead_Click(object sender, EventArgs e)
        {
            this.MarkSelectedCategoryAsRead();
        }

        private void mnuShcedules_Click(object sender, EventArgs e)
        {
            this.ShowScheduleSettings();
        }

        private void mainFrm_Resize(object sender, EventArgs e)
        {
            // All four views share the whole client area, so each resize gives each of them the
            // new rectangle.
            this.catView.Bounds = this.ClientRectangle;
            this.fView.Bounds = this.ClientRectangle;
            this.cView.Bounds = this.ClientRectangle;
            this.browser.Bounds = this.ClientRectangle;
        }

        private void browser_Navigating(object sender, OpenNETCF.Windows.Forms.WebBrowserNavigatingEventArgs e)
        {
            // The wait cursor set on Navigating is cleared in browser_DocumentCompleted. A
            // navigation that never completes leaves it showing.
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;
        }

        private void browser_DocumentCompleted(object sender, OpenNETCF.Windows.Forms.WebBrowserDocumentCompletedEventArgs e)
        {
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;
        }

        private void mnuDownloadImages_Click(object sender, EventArgs e)
        {
            // The config value is toggled first. The menu check and the browser's DownloadImages
            // setting are then copied from it, so all three agree.
            this._theConfig.ShowImages = !this._theConfig.ShowImages;
            this.mnuDownloadImages.Checked = this._theConfig.ShowImages;
            this._theConfig.SaveConfigToFile();
			MessageBox.Show("SmartRss demo will not save any setting changes, default settings will be restored on next start up.", "SmartRss", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1);
            this.browser.DownloadImages = this._theConfig.ShowImages;
        }

        private void mnuPreFetchImages_Click(object sender, EventArgs e)
        {
            // Only the config flag changes here. GetNewsTimerProc reads PreFetchImages on each
            // channel of each run, so the new value takes effect on the next scheduled fetch.
            this._theConfig.PreFetchImages = !this._theConfig.PreFetchImages;
            this.mnuPreFetchImages.Checked = this._theConfig.PreFetchImages;
            this._theConfig.SaveConfigToFile();
			MessageBox.Show("SmartRss demo will not save any setting changes, default settings will be restored on next start up.", "SmartRss", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1);
        }

        private void _preFetchBrowser_DocumentCompleted(object sender, OpenNETCF.Windows.Forms.WebBrowserDocumentCompletedEventArgs e)
        {
            // This releases the timer thread waiting in GetNewsTimerProc once the hidden browser
            // has finished loading a channel's pre-fetch HTML.
            this._nextChannelEvent.Set();
        }

        


        #endregion 

        #region consturctor stuffs
        /// <summary>
        /// Both are created, changed and stopped only through SetupTimers and StopTimers. Their
        /// callbacks run on thread-pool threads, not on the UI thread.
        /// </summary>
        protected System.Threading.Timer _getNewsTimer;
        protected System.Threading.Timer _setTriggerTimer;

        /// <summary>
        /// Runs from the constructor after InitializeComponent, so the menu items it updates
        /// already exist. The ShowManager is built first because Feeds2 and the item view both take
        /// it.
        /// </summary>
        private void DoOtherInit()
        {    
            this._showManager = new SmartRss.PodCast.ShowManager(this._theConfig, this._theResManager);
            feeds2 = new Feeds2(this._theConfig, this._showManager);

            // The category view starts visible and the other three start hidden.
            // FillFeedsViewFromFile later shows whichever list the config asks for.
            this.catView = new CategoryView(this.feeds2);
            this.catView.Parent = this;
            this.catView.Bounds = this.ClientRectangle;            
            this.catView.Font = this.Font;
            this.catView.KeyDown += new KeyEventHandler(this.catView_KeyDown);


            this.fView = new FeedsView();
            this.fView.Parent = this;
            this.fView.Bounds = this.ClientRectangle;
            this.fView.Font = this.Font;
            this.fView.Visible = false;
            this.fView.KeyDown += new KeyEventHandler(this.FView_KeyDown);
            this.fView.WrapText = _theConfig.WrapText;

            this.cView = new RssChannelView(this._showManager);
            this.cView.Parent = this;
            this.cView.Bounds = this.ClientRectangle;
            this.cView.Font = this.Font;
            this.cView.Visible = false;
            this.cView.KeyDown += new KeyEventHandler(this.CView_KeyDown);
            this.cView.WrapText = _theConfig.WrapText;

            // The browser is added through Controls.Add, not through Parent as the list views are.
            // It starts hidden until ShowItem shows it.
            this.browser = new OpenNETCF.Windows.Forms.WebBrowser();
            this.browser.BorderStyle = BorderStyle.FixedSingle;
            this.browser.Visible = false;
            this.browser.Bounds = new Rectangle(0, 0, this.ClientSize.Width, this.ClientSize.Height);
            this.Controls.Add(this.browser);
            
            
            this.browser.Navigated += new OpenNETCF.Windows.Forms.WebBrowserNavigatedEventHandler(this.browser_Navigated);
            this.browser.Navigating += new OpenNETCF.Windows.Forms.WebBrowserNavigatingEventHandler(this.browser_Navigating);
            this.browser.DocumentCompleted += new OpenNETCF.Windows.Forms.WebBrowserDocumentCompletedEventHandler(this.browser_DocumentCompleted);
            
            
            // These bounds replace the location and size set in InitializeComponent. The result is
            // a small orange square in the top-left corner that ShowItem shows while the displayed
            // article was unread.
            this.lblIndicator.Parent = this;
            this.lblIndicator.BackColor = Color.Orange;
            this.lblIndicator.Bounds = new Rectangle(2, 2, 6, 6);

            // The filter is installed application-wide through ApplicationEx, so it sees key
            // messages before the browser does. Its BrowserKeyProc event feeds keyFilter_KeyProc.
            keyFilter = new KeyFilter(this.browser);
            keyFilter.BrowserKeyProc += new KeyProc(this.keyFilter_KeyProc);
            OpenNETCF.Windows.Forms.ApplicationEx.AddMessageFilter(keyFilter);

            this.mnuWrapText.Checked = this._theConfig.WrapText;
            this.mnuCatView.Checked = this._theConfig.CategoryView;
            this.mnuDownloadImages.Checked = this._theConfig.ShowImages;
            this.browser.DownloadImages = this._theConfig.ShowImages;
            this.mnuPreFetchImages.Checked = this._theConfig.PreFetchImages;
            // Both folders are created before the data-file check below. tryReClaimLost, reached
            // through CreateInitialFeeds, lists SubDataPath, and Directory.GetFiles throws on a
            // missing folder.
            SmartRssFile.MkDir(this._theConfig.SubDataPath);
            SmartRssFile.MkDir(this._theConfig.DataPath + "\\Media");

            // With no data file, an empty feed list is written and any channels whose .chn files
            // survive in the sub-data folder are recovered into it.
            if (!System.IO.File.Exists(this._theConfig.DataFilePathAndName))
            {
                this.CreateInitialFeeds();
            }

			try
			{
                // An empty Lang setting counts as English. The chosen code then picks which
                // language item is checked and disabled, so the current language cannot be
                // selected again.
                if (this._theConfig.Lang == "")
                {
                    currentLang = "en";
                }
                else
                {
                    currentLang = this._theConfig.Lang;
                }

                if (currentLang == "en")
                {
                    this.mnuEng.Checked = true;
                    this.mnuEng.Enabled = false;
                }
                else if (currentLang == "chs")
                {
                    this.mnuCn.Checked = true;
                    this.mnuCn.Enabled = false;
                }
                else if (currentLang == "cht")
                {
                    this.mnuTw.Checked = true;
                    this.mnuTw.Enabled = false;
                }

                // Any failure while translating the form or setting the language menu is
                // swallowed, and the window carries on with the designer texts.
                Helper.TranslateForm(this, this._theResManager, this.currentLang);
			}
			catch
			{
			}
        }

        /// <summary>
        /// The empty list is written first, so a data file exists, and tryReClaimLost then adds
        /// recovered channels and saves again.
        /// </summary>
        private void CreateInitialFeeds()
        {
            this.feeds2.ToFile();
            this.tryReClaimLost();
        }
        #endregion

        #region components
        private System.Windows.Forms.MainMenu feedsMenu;
        private System.Windows.Forms.MenuItem feeds_new;
        private System.Windows.Forms.MenuItem feeds_exit;
        private System.Windows.Forms.MenuItem feeds_update;
        private System.Windows.Forms.MenuItem Feeds_Delete;
        private System.Windows.Forms.MenuItem Feeds_AllRead;
        private System.Windows.Forms.MenuItem Feeds_Edit;
        private System.Windows.Forms.MenuItem Feeds_Settings;
        /// <summary>
        /// Field initialisers run before the constructor body, so the config and resource manager
        /// are ready when InitializeComponent and DoOtherInit use them.
        /// </summary>
        private SmartRssConfig _theConfig = SmartRssConfig.LoadConfigFromFile();
        private System.Resources.ResourceManager _theResManager = Helper.GetResManager();
        private OpenNETCF.Windows.Forms.WebBrowser browser;
        /// <summary>
        /// The category name shown in the channel list, or null when category view is off.
        /// ShowFeeds passes it to AddFeeds as the filter.
        /// </summary>
        private string currentCategory;
        private int currentCategoryIndex;
        private Feeds2 feeds2 = null;
        private FeedsView fView;
        /// <summary>
        /// Cached channel for the item view. It is loaded from its file only while null, so callers
        /// set it to null to force a reload.
        /// </summary>
        private Rss20Channel currentChannel = null;
        /// <summary>
        /// Row in the channel list. It counts rows of fView, not positions in feeds2, because in
        /// category view fView holds only one category's channels.
        /// </summary>
        private int currentChannelIndex = 0;
        private int currentItemIndex = 0;
        private RssChannelView cView;
        private CategoryView catView;
        private SmartRss.PodCast.ShowManager _showManager;
        private System.Windows.Forms.MenuItem mnuWrapText;
        private System.Windows.Forms.MenuItem mnuOtherSettings;
        private System.Windows.Forms.MenuItem mnuLanguage;
        private System.Windows.Forms.MenuItem mnuEng;
        private System.Windows.Forms.MenuItem mnuCn;
        private System.Windows.Forms.MenuItem mnuTw;
        private System.Windows.Forms.MenuItem mnuMenu;
        private System.Windows.Forms.MenuItem mnuAllChannels;
        private System.Windows.Forms.MenuItem mnuSelectedChannels;
        private System.Windows.Forms.MenuItem mnuPodcasts;
        private System.Windows.Forms.MenuItem mnuPodcastsAll;
        private System.Windows.Forms.MenuItem mnuPodcastsSelected;
        private System.Windows.Forms.MenuItem mnuPodcastDownload;
        private System.Windows.Forms.MenuItem mnuPodcastsSettings;
        private System.Windows.Forms.MenuItem mnuExportOpml;
        private System.Windows.Forms.MenuItem mnuAbout;
        private System.Windows.Forms.MenuItem mnuCatView;
        private System.Windows.Forms.MenuItem mnuFeedsBack;
        private System.Windows.Forms.MenuItem menuItem6;
        private System.Windows.Forms.MenuItem mnuCategory;
        private System.Windows.Forms.MenuItem mnuGetNewsCat;
        private System.Windows.Forms.MenuItem mnuPodcastsSelectedCat;
        private System.Windows.Forms.MenuItem mnuSubscriptions;
        private string currentLang;
        private System.Windows.Forms.MenuItem mnuItemPlay;
        private System.Windows.Forms.MenuItem mnuItemDownload;
        private System.Windows.Forms.MenuItem mnuItemDelete;
        private System.Windows.Forms.MenuItem menuCategoryAsRead;
        private System.Windows.Forms.MenuItem mnuShcedules;
        private KeyFilter keyFilter;
        private System.Windows.Forms.MenuItem mnuBrowser;
        private System.Windows.Forms.MenuItem mnuDownloadImages;
        private System.Windows.Forms.Label lblIndicator;
        private System.Windows.Forms.MenuItem mnuPreFetchImages;
        /// <summary>
        /// Holds at most one boolean entry; only its count is read, by NavBack.
        /// </summary>
        private System.Collections.Stack browserHistory = new System.Collections.Stack();
        /// <summary>
        /// Created lazily by InvokeDoPreFetch on the UI thread and kept hidden; it exists only to
        /// load pre-fetch HTML.
        /// </summary>
        private OpenNETCF.Windows.Forms.WebBrowser _preFetchBrowser = null;
        /// <summary>
        /// Starts unset. InvokeDoPreFetch or the hidden browser's DocumentCompleted sets it, and
        /// the single WaitOne in GetNewsTimerProc consumes it, since an AutoResetEvent resets after
        /// releasing one waiter.
        /// </summary>
        protected System.Threading.AutoResetEvent _nextChannelEvent = new System.Threading.AutoResetEvent(false);
        /// <summary>
        /// When true, the next ShowFeeds clears and refills the channel list from feeds2;
        /// catViewDirty does the same for ShowCategories. Every handler that changes counts, read
        /// flags or membership sets both.
        /// </summary>
        private bool fViewDirty = true;
        private bool catViewDirty = true;
        /// <summary>
        /// Set by manual retrieval and add-channel jobs before they lock feeds2 and cleared after
        /// they release it. A timer tick that sees it set skips its run.
        /// </summary>
        private bool _manualRetrieving = false;
        #endregion


		#region Init / Exit

        /// <summary>
        /// Designer setup must come before DoOtherInit, which sets checks on the menu items and
        /// adds controls next to the indicator label.
        /// </summary>
        public mainFrm()
        {
            InitializeComponent();
            DoOtherInit();
        }

		protected override void Dispose( bool disposing )
		{
			base.Dispose( disposing );
		}
		#endregion

		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
            this.feedsMenu = new MainMenu();
            this.mnuFeedsBack = new MenuItem();
            this.mnuMenu = new MenuItem();

            this.feeds_update = new MenuItem();
            this.mnuAllChannels = new MenuItem();
            this.mnuSelectedChannels = new MenuItem();
            this.mnuGetNewsCat = new MenuItem();
            
            this.mnuSubscriptions = new MenuItem();
            this.feeds_new = new MenuItem();
            this.Feeds_Edit = new MenuItem();
            this.Feeds_Delete = new MenuItem();
            this.Feeds_AllRead = new MenuItem();
            this.menuCategoryAsRead = new MenuItem();
            this.mnuCategory = new MenuItem();
            this.mnuExportOpml = new MenuItem();
            
            

            this.mnuPodcasts = new MenuItem();
            this.mnuItemPlay = new MenuItem();
            this.mnuItemDownload = new MenuItem();
            this.mnuItemDelete = new MenuItem();
            this.mnuPodcastsAll = new MenuItem();
            this.mnuPodcastsSelected = new MenuItem();
            this.mnuPodcastsSelectedCat = new MenuItem();
            this.mnuPodcastDownload = new MenuItem();
            

            this.Feeds_Settings = new MenuItem();
            this.mnuWrapText = new MenuItem();
            this.mnuCatView = new MenuItem();
            this.mnuLanguage = new MenuItem();
            this.mnuEng = new MenuItem();
            this.mnuCn = new MenuItem();
            this.mnuTw = new MenuItem();
            this.mnuBrowser = new MenuItem();
            this.mnuDownloadImages = new MenuItem();
            this.mnuPreFetchImages = new MenuItem();
            this.mnuPodcastsSettings = new MenuItem();
            this.mnuOtherSettings = new MenuItem();
            this.mnuShcedules = new MenuItem();
            this.mnuAbout = new MenuItem();
            
            this.feeds_exit = new MenuItem();

            this.menuItem6 = new MenuItem();
            
            this.lblIndicator = new Label();
            
            
            this.feedsMenu.MenuItems.Add(this.mnuFeedsBack);
            this.feedsMenu.MenuItems.Add(this.mnuMenu);

            this.mnuFeedsBack.Text = "";
            this.mnuFeedsBack.Click += new EventHandler(this.mnuFeedsBack_Click);

            
            this.mnuMenu.MenuItems.Add(this.feeds_update);
            this.mnuMenu.MenuItems.Add(this.mnuSubscriptions);
            this.mnuMenu.MenuItems.Add(this.mnuPodcasts);
            this.mnuMenu.MenuItems.Add(this.Feeds_Settings);
            this.mnuMenu.MenuItems.Add(this.feeds_exit);
            this.mnuMenu.Text = "Menu";

            this.feeds_update.MenuItems.Add(this.mnuAllChannels);
            this.feeds_update.MenuItems.Add(this.mnuSelectedChannels);
            this.feeds_update.MenuItems.Add(this.mnuGetNewsCat);
			this.feeds_update.Text = "Get news";
            this.feeds_update.Popup += new EventHandler(this.feeds_update_Popup);
			
            this.mnuAllChannels.Text = "All channels";
            this.mnuAllChannels.Click += new System.EventHandler(this.menuItem4_Click);
            this.mnuSelectedChannels.Text = "Current channel";
            this.mnuSelectedChannels.Click += new System.EventHandler(this.menuItem5_Click);
            this.mnuGetNewsCat.Text = "Current category";
            this.mnuGetNewsCat.Click += new EventHandler(this.mnuGetNewsCat_Click);
            

            this.mnuSubscriptions.MenuItems.Add(this.feeds_new);
            this.mnuSubscriptions.MenuItems.Add(this.Feeds_Edit);
            this.mnuSubscriptions.MenuItems.Add(this.Feeds_Delete);
            this.mnuSubscriptions.MenuItems.Add(this.Feeds_AllRead);
            this.mnuSubscriptions.MenuItems.Add(this.menuCategoryAsRead);
            this.mnuSubscriptions.MenuItems.Add(this.mnuCategory);
            this.mnuSubscriptions.MenuItems.Add(this.mnuExportOpml);
			this.mnuSubscriptions.Text = "Subscriptions";
            this.mnuSubscriptions.Popup += new EventHandler(this.mnuSubscriptions_Popup);
			// 
			// feeds_new
			// 
			this.feeds_new.Text = "Add channel...";
            this.feeds_new.Click += new EventHandler(this.Feeds_New_Click);
			// 
			// Feeds_Edit
			// 
			this.Feeds_Edit.Text = "Edit channel...";
            this.Feeds_Edit.Click += new EventHandler(this.Feeds_Edit_Click);
			// 
			// Feeds_Delete
			// 
			this.Feeds_Delete.Text = "Delete channel";
            this.Feeds_Delete.Click += new EventHandler(this.Feeds_Delete_Click);
			// 
			// Feeds_AllRead
			// 
			this.Feeds_AllRead.Text = "Mark channel as read";
            this.Feeds_AllRead.Click += new EventHandler(this.Feeds_AllRead_Click);
            // 
            // menuCategoryAsRead
            // 
            this.menuCategoryAsRead.Text = "Mark category as read";
            this.menuCategoryAsRead.Click += new EventHandler(this.menuCategoryAsRead_Click);

            this.mnuCategory.Text = "Categories...";
            this.mnuCategory.Click += new EventHandler(this.mnuCategory_Click);
            // 
            // mnuExportOpml
            // 
            this.mnuExportOpml.Text = "Export to Opml file...";
            this.mnuExportOpml.Click += new EventHandler(this.mnuExportOpml_Click);
            // 
            // mnuPodcasts
            // 
            this.mnuPodcasts.MenuItems.Add(this.mnuItemPlay);
            this.mnuPodcasts.MenuItems.Add(this.mnuItemDownload);
            this.mnuPodcasts.MenuItems.Add(this.mnuItemDelete);
            this.mnuPodcasts.MenuItems.Add(this.mnuPodcastsAll);
            this.mnuPodcasts.MenuItems.Add(this.mnuPodcastsSelected);
            this.mnuPodcasts.MenuItems.Add(this.mnuPodcastsSelectedCat);
            this.mnuPodcasts.MenuItems.Add(this.mnuPodcastDownload);
            this.mnuPodcasts.Text = "Podcasts";
            this.mnuPodcasts.Popup += new EventHandler(this.mnuPodcasts_Popup);
            // 
            // mnuItemPlay
            // 
            this.mnuItemPlay.Text = "Play podcast";
            this.mnuItemPlay.Click += new EventHandler(this.mnuItemPlay_Click);
            // 
            // mnuItemDownload
            // 
            this.mnuItemDownload.Text = "Download podcast";
            this.mnuItemDownload.Click += new EventHandler(this.mnuItemDownload_Click);
            // 
            // mnuItemDelete
            // 
            this.mnuItemDelete.Text = "Delete podcast";
            this.mnuItemDelete.Click += new EventHandler(this.mnuItemDelete_Click);
            // 
            // mnuPodcastsAll
            // 
            this.mnuPodcastsAll.Text = "In  all channels...";
            this.mnuPodcastsAll.Click += new EventHandler(this.mnuPodcastsAll_Click);
            // 
            // mnuPodcastsSelected
            // 
            this.mnuPodcastsSelected.Text = "In current channel...";
            this.mnuPodcastsSelected.Click += new EventHandler(this.mnuPodcastsSelected_Click);
            // 
            // mnuPodcastsSelectedCat
            // 
            this.mnuPodcastsSelectedCat.Text = "In current category...";
            this.mnuPodcastsSelectedCat.Click += new EventHandler(this.mnuPodcastsSelectedCat_Click);
            // 
            // mnuPodcastDownload
            // 
            this.mnuPodcastDownload.Text = "Download list...";
            this.mnuPodcastDownload.Click += new EventHandler(this.mnuPodcastDownload_Click);
            
			// 
			// Feeds_Settings
			// 
            this.Feeds_Settings.MenuItems.Add(this.mnuWrapText);
            this.Feeds_Settings.MenuItems.Add(this.mnuCatView);
            this.Feeds_Settings.MenuItems.Add(this.mnuLanguage);
            this.Feeds_Settings.MenuItems.Add(this.mnuBrowser);
            this.Feeds_Settings.MenuItems.Add(this.mnuPodcastsSettings);
            this.Feeds_Settings.MenuItems.Add(this.mnuOtherSettings);
            this.Feeds_Settings.MenuItems.Add(this.mnuShcedules);
            this.Feeds_Settings.MenuItems.Add(this.mnuAbout);
			this.Feeds_Settings.Text = "Settings";
			// 
			// mnuWrapText
			// 
			this.mnuWrapText.Checked = true;
			this.mnuWrapText.Text = "Wrap text";
            this.mnuWrapText.Click += new EventHandler(this.mnuWrapText_Click);
            //
            // mnuCatView
            //
            this.mnuCatView.Checked = true;
            this.mnuCatView.Text = "Category View";
            this.mnuCatView.Click += new EventHandler(this.mnuCatView_Click);
			// 
			// mnuLanguage
			// 
			this.mnuLanguage.MenuItems.Add(this.mnuEng);
			this.mnuLanguage.MenuItems.Add(this.mnuCn);
			this.mnuLanguage.MenuItems.Add(this.mnuTw);
			this.mnuLanguage.Text = "Language";
			// 
			// mnuEng
			// 
			this.mnuEng.Text = "English";
            this.mnuEng.Click += new EventHandler(this.mnuEng_Click);
			// 
			// mnuCn
			// 
			this.mnuCn.Text = "Chinese Simplified";
            this.mnuCn.Click += new EventHandler(this.mnuCn_Click);
			// 
			// mnuTw
			// 
			this.mnuTw.Text = "Chinese Traditional";
            this.mnuTw.Click += new EventHandler(this.mnuTw_Click);
            // 
            // mnuBrowser
            // 
            this.mnuBrowser.MenuItems.Add(this.mnuDownloadImages);
            this.mnuBrowser.MenuItems.Add(this.mnuPreFetchImages);
            this.mnuBrowser.Text = "Browser settings...";
            // 
            // mnuDownloadImages
            // 
            this.mnuDownloadImages.Checked = true;
            this.mnuDownloadImages.Text = "Show images";
            this.mnuDownloadImages.Click += new EventHandler(this.mnuDownloadImages_Click);
            //
            // mnuPodcastsSettings
            //
            this.mnuPodcastsSettings.Text = "Podcasts settings...";
            this.mnuPodcastsSettings.Click += new EventHandler(this.mnuPodcastsSettings_Click);
			// 
			// mnuOtherSettings
			// 
			this.mnuOtherSettings.Text = "Other settings...";
            this.mnuOtherSettings.Click += new EventHandler(this.mnuOtherSettings_Click);

            // 
            // mnuShcedules
            // 
            this.mnuShcedules.Text = "Schedules...";
            this.mnuShcedules.Click += new EventHandler(this.mnuShcedules_Click);

			// 
			// mnuAbout
			// 
			this.mnuAbout.Text = "About";
            this.mnuAbout.Click += new EventHandler(this.mnuAbout_Click);
			// 
			// feeds_exit
			// 
			this.feeds_exit.Text = "Exit";
            this.feeds_exit.Click += new EventHandler(this.Feeds_Exit_Click);
			// 
            // menuItem6
            // 
            this.menuItem6.Text = "";

            // 
            // lblIndicator
            // 
            this.lblIndicator.Location = new System.Drawing.Point(40, 24);
            this.lblIndicator.Size = new System.Drawing.Size(5, 5);
            this.lblIndicator.Visible = false;
			// 
            // mnuPreFetchImages
            // 
            this.mnuPreFetchImages.Text = "Pre-Fetch images";
            this.mnuPreFetchImages.Click += new EventHandler(this.mnuPreFetchImages_Click);
			// 
            // mainFrm
            // 
            this.ClientSize = new System.Drawing.Size(210, 233);
            this.Controls.Add(this.lblIndicator);
            this.Font = new System.Drawing.Font("Nina", 10F, System.Drawing.FontStyle.Regular);
            System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(mainFrm));
			this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.Menu = this.feedsMenu;
			this.Text = "SmartRss";
            this.Load += new EventHandler(this.mainFrm_Load);
            this.Resize += new EventHandler(this.mainFrm_Resize);
		}

        #endregion

        #region Main
		/// <summary>
		/// Entry point. ApplicationEx.Run runs the message loop, so filters added through
		/// ApplicationEx.AddMessageFilter are used.
		/// </summary>
		static void Main() 
		{
            ApplicationEx.Run(new mainFrm());
		}

		#endregion

        #region Main stuffs

        /// <summary>
        /// Offered only when the list is empty after loading. A Yes answer downloads a default OPML
        /// list and runs the retrieval dialog over it with auto-close set.
        /// </summary>
        private void DoInitFeedCheck()
        {
            if (this.feeds2.Count == 0)
            {
                string s = "There is no channel in your subscription list, do you want to download a set of default channels from MilaRa?";
                s = Helper.GetLocalizedString("msgNoDefaultFeed", this._theConfig.Lang, s, _theResManager);
                DialogResult r;
                r = MessageBox.Show(s, "SmartRss", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1);
                if (r == DialogResult.Yes)
                {
                    {
                        try
                        {
                            Cursor.Current = Cursors.WaitCursor;
                            string s0 = "http://www.feeds.example/Feeds/SmartRssInit.xml";
                            // An agent code from Helper is appended as the query string of the
                            // OPML address.
                            s0 = s0 + "?" + Helper.GetAgentCode();
                            OpmlReader fr = new OpmlReader(s0);
                            ChannelLinkCollection fcol = fr.Read();
                            // The dialog adds the fetched channels to feeds2. Afterwards both
                            // lists are marked dirty and reset to the first category and channel,
                            // so the new channels appear from the top.
                            RetrieveFeeds fRF = new RetrieveFeeds(this._theConfig, this._theResManager, fcol, this.feeds2, true);
                            fRF.ShowDialog();

                            this.fViewDirty = true;
                            this.catViewDirty = true;
                            this.currentCategoryIndex = 0;
                            this.currentChannelIndex = 0;
                            this.ShowFeedsOrCategories();
                            fRF = null;
                        }
                        catch
                        {
                            // Any failure, whether reading the OPML, parsing it or retrieving the
                            // channels, ends in this one localized message; the finally block
                            // restores the cursor either way.
                            s = "Failed retrieving channels from MilaRa, might not have internet connection.";
                            s = Helper.GetLocalizedString("msgNoConnection", this._theConfig.Lang, s, _theResManager);
                            r = MessageBox.Show(s, 
                                "SmartRss", 
                                MessageBoxButtons.OK,
                                MessageBoxIcon.Exclamation,
                                MessageBoxDefaultButton.Button1);
                        }
                        finally
                        {
                            Cursor.Current = Cursors.Default;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// The check runs on its own thread at below-normal priority, so the start-up sequence in
        /// mainFrm_Load does not wait for it.
        /// </summary>
        private void DoVersionCheck()
        {
            VersionChecker fVChecker = new VersionChecker(this._theConfig, this._theResManager);
            Thread fVThread = new Thread(new ThreadStart(fVChecker.TimedVersionCheckProc));
            fVThread.Priority = ThreadPriority.BelowNormal;
            fVThread.Start();            
        }

        /// <summary>
        /// The form is translated first. If TranslateForm throws NotSupportedException, the menu
        /// checks and the saved Lang are left unchanged and only the message below is shown.
        /// </summary>
        private void switchLang(string langCode)
        {
            try
            {
                this.currentLang = langCode;
                Helper.TranslateForm(this, this._theResManager, this.currentLang);
                // All three language items are reset to unchecked and enabled, then the chosen one
                // is checked and disabled again. An unknown code leaves all three enabled.
                this.mnuEng.Checked = false;
                this.mnuEng.Enabled = true;
                this.mnuCn.Checked = false;
                this.mnuCn.Enabled = true;
                this.mnuTw.Checked = false;
                this.mnuTw.Enabled = true;

                if (langCode == "en")
                {
                    this.mnuEng.Checked = true;
                    this.mnuEng.Enabled = false;
                }
                else if (langCode == "chs")
                {
                    this.mnuCn.Checked = true;
                    this.mnuCn.Enabled = false;
                }
                else if (langCode == "cht")
                {
                    this.mnuTw.Checked = true;
                    this.mnuTw.Enabled = false;
                }

                // The code is stored and saved only after the translation succeeded.
                this._theConfig.Lang = langCode;
                this._theConfig.SaveConfigToFile();
            }
            catch (NotSupportedException)
            {
                // The message key is "msgLangNotSupported." followed by the code. When the
                // resources have no such entry, GetString gives null and the English text above
                // stays.
                string fMsg = "Your phone does not support selected language.";
                string fTemp = this._theResManager.GetString("msgLangNotSupported." + langCode);
                if (fTemp != null)
                {
                    fMsg = fTemp;
                }

                MessageBox.Show(fMsg, "SmartRss", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1);
            }
        }

        /// <summary>
        /// The old values are captured before the dialog opens because FrmSettings edits the shared
        /// config in place. Cancel returns before any follow-up work, leaving whatever the dialog
        /// already wrote into the config.
        /// </summary>
        private void showSettingDialog()
        {
            int oldMaxItems = this._theConfig.MaxItemsPerChannel;
            string oldDataPathAndName = this._theConfig.DataFilePathAndName;
            string oldSubDataPath = this._theConfig.SubDataPath;
            string oldPodcastPath = this._theConfig.PodcastDataPath;

            FrmSettings fSetting = new FrmSettings(this._theConfig, this._theResManager);
            DialogResult r = fSetting.ShowDialog();
            if (r == DialogResult.Cancel)
            {
                return;
            }

            Cursor.Current = Cursors.WaitCursor;

            // Only a lower limit trims stored items. For example, going from 50 to 20 items per
            // channel calls TruncateList, while going from 20 to 50 does nothing. The file is
            // rewritten and the lists are marked dirty only when TruncateList reports a change.
            if (oldMaxItems > this._theConfig.MaxItemsPerChannel)
            {
                if (this.feeds2.TruncateList())
                {
                    this.feeds2.ToFile();
                    this.fViewDirty = true;
                    this.catViewDirty = true;
                }
            }

            // A new data-file location moves the data file, then every file and subfolder of the
            // old sub-data folder, then the podcast files. Each move builds its target by
            // replacing the old folder path inside the full path with the new one.
            if (oldDataPathAndName != this._theConfig.DataFilePathAndName)
            {
                SmartRssFile.MkDir(this._theConfig.SubDataPath);
                System.IO.File.Move(oldDataPathAndName, this._theConfig.DataFilePathAndName);
                string[] sl = System.IO.Directory.GetFiles(oldSubDataPath);
                int i;
                for (i = 0; i < sl.Length; i++)
                {
                    System.IO.File.Move(sl[i], sl[i].Replace(oldSubDataPath, this._theConfig.SubDataPath));
                }
                string[] sd = System.IO.Directory.GetDirectories(oldSubDataPath);
                for (i = 0; i < sd.Length; i++)
                {
                    System.IO.Directory.Move(sd[i], sd[i].Replace(oldSubDataPath, this._theConfig.SubDataPath));
                }

                SmartRssFile.MkDir(this._theConfig.PodcastDataPath);
                sl = System.IO.Directory.GetFiles(oldPodcastPath);
                for (i = 0; i < sl.Length; i++)
                {
                    System.IO.File.Move(sl[i], sl[i].Replace(oldPodcastPath, this._theConfig.PodcastDataPath));
                }

                // Directory.Delete without the recursive flag throws if anything is still left in
                // the folder.
                System.IO.Directory.Delete(oldSubDataPath);
                System.IO.Directory.Delete(oldPodcastPath);
            }

            Cursor.Current = Cursors.Default;
            MessageBox.Show("SmartRss demo will not save any setting changes, default settings will be restored on next start up.", "SmartRss", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1);
            this.ShowFeedsOrCategories();
        }

        /// <summary>
        /// Visibility and menu changes happen only when switching in from another view. The rebuild
        /// and selection below run on every call.
        /// </summary>
        private void ShowCategories()
        {
            if (this.catView.Visible == false)
            {
                // The Back item is blanked and disabled here because the category list is the top
                // level.
                this.Menu = this.feedsMenu;
                this.mnuFeedsBack.Enabled = false;
                this.mnuFeedsBack.Text = "";


                this.catView.Visible = true;

                this.fView.Visible = false;
                this.browser.Visible = false;
                this.lblIndicator.Visible = false;
                this.cView.Visible = false;
                this.Text = "SmartRss";
            }

            Cursor.Current = Cursors.WaitCursor;
            // A rebuild clears the rows and lets AddCategories refill them from feeds2. Without
            // the dirty flag, the existing rows are kept and only the selection is refreshed.
            if (this.catViewDirty)
            {

                this.catView.Items.Clear();

                
                this.catView.AddCategories();

                this.catViewDirty = false;
            }
            // Selection is restored only on a non-empty list, because clamping an empty list
            // leaves the index at -1.
            if (this.catView.Items.Count > 0)
            {
                this.EnsureCategoryIndexInRange();
                this.catView.SelectedIndex = this.currentCategoryIndex;
                this.catView.EnsureVisible(this.currentCategoryIndex);
            }

            this.catView.Refresh();
            this.catView.Focus();

            
            Cursor.Current = Cursors.Default;

        }


        /// <summary>
        /// Shows the channel list for the current category, or all channels when category view is
        /// off. The list is rebuilt only while fViewDirty is set, and the selection is restored
        /// from currentChannelIndex, clamped to the rows present.
        /// </summary>
        private void ShowFeeds()
        {

            if (this.fView.Visible == false)
            {
                // Back is offered only in category view, where it leads to the category list.
                // Without categories the channel list is the top level.
                if (this._theConfig.CategoryView)
                {
                    this.mnuFeedsBack.Enabled = true;
                    
                    string fStr = Helper.GetLocalizedString("strBack", this.currentLang, "Back", this._theResManager);
                    this.mnuFeedsBack.Text = fStr;

                }
                else
                {
                    this.mnuFeedsBack.Enabled = false;
                    this.mnuFeedsBack.Text = "";
                }

                this.catView.Visible = false; ;

                this.fView.Visible = true;
                this.browser.Visible = false;
                this.lblIndicator.Visible = false;
                this.cView.Visible = false;
            }
				
            Cursor.Current = Cursors.WaitCursor;
            if (this.fViewDirty)
            {
                // The category is read back from the category view at the clamped index. This is
                // how the 2 and 5 keys, which only move the index, change the category shown.
                if (this._theConfig.CategoryView)
                {
                    this.EnsureCategoryIndexInRange();
                    this.currentCategory = ((Category)this.catView.Items[this.currentCategoryIndex].Tag).CategoryName;
                    

                }
                else
                {
                    this.currentCategory = null;
                }

                this.fView.Items.Clear();
                this.fView.AddFeeds(this.feeds2.Items, this.currentCategory);
                this.fViewDirty = false;

            }

            // 更改窗口标题
            if (this._theConfig.CategoryView)
            {
                // The title is shortened to two thirds of the client width. For example, a width
                // of 210 gives 210 / 3 * 2 = 140 pixels, with integer division.
                Graphics gr = this.CreateGraphics();
                this.Text = Helper.ShortString(this.currentCategory, gr, this.Font, (this.ClientSize.Width / 3) * 2);
                gr.Dispose();                
            }
            else
            {
                this.Text = "SmartRss";
            }

            if (this.fView.Items.Count > 0)
            {
                this.EnsureChannelIndexInRange();
                this.fView.SelectedIndex = this.currentChannelIndex;
                this.fView.EnsureVisible(this.currentChannelIndex);
            }

            this.fView.Refresh();
            this.fView.Focus();


            Cursor.Current = Cursors.Default;
        }        

        /// <summary>
        /// With an empty channel list the view switches but nothing is loaded. Otherwise the cached
        /// channel is reused, or, when it is null, loaded from the file named by the link at the
        /// clamped channel row, which also sets the window title.
        /// </summary>
        public void ShowChannel()
        {
            if (this.cView.Visible == false)
            {
                this.catView.Visible = false;
                this.fView.Visible = false;
                this.browser.Visible = false;
                this.lblIndicator.Visible = false;
                this.cView.Visible = true;

                this.mnuFeedsBack.Enabled = true;

                string fStr = Helper.GetLocalizedString("strBack", this.currentLang, "Back", this._theResManager);
                this.mnuFeedsBack.Text = fStr;
            }

            if (this.fView.Items.Count == 0)
            {
                return;
            }

            Cursor.Current = Cursors.WaitCursor;
            if (this.currentChannel == null)
            {
                this.EnsureChannelIndexInRange();
                ChannelLink cLink = (ChannelLink)this.fView.Items[this.currentChannelIndex].Tag;
                this.currentChannel = SmartRssFile.FileToChannel(cLink.ChannelFileName, this._theConfig);
                Graphics gr = this.CreateGraphics();
                this.Text = Helper.ShortString(this.currentChannel.Title, gr, this.Font, (this.ClientSize.Width / 3) * 2);
                gr.Dispose();                
            }

            // The item rows are rebuilt on every call, so read flags changed by ShowItem or
            // MarkSelectedChannelAsRead show up when returning here.
            this.cView.Items.Clear();
            this.cView.AddChannel(this.currentChannel, false);

            if (this.currentChannel.Items.Count > 0)
            {
                this.EnsureItemIndexInRange();
                this.cView.SelectedIndex = this.currentItemIndex;
                this.cView.EnsureVisible(this.currentItemIndex);
            }

            this.cView.Refresh();
            this.cView.Focus();
            Cursor.Current = Cursors.Default;
        }

        /// <summary>
        /// Renders the article at currentItemIndex in the browser. The index is clamped to the
        /// item-view rows, which MoveToNextArticle and MoveToPreviousArticle rely on. The first
        /// view of an unread item marks it read and saves its channel and the feed list.
        /// </summary>
        public void ShowItem()
        {
            bool notSaveItem = false;
            this.lblIndicator.Visible = false;
            
            if (this.currentChannel.Items.Count == 0)
            {
                return;
            }

            if (this.browser.Visible == false)
            {
                this.mnuFeedsBack.Enabled = true;
                string fStr = Helper.GetLocalizedString("strBack", this.currentLang, "Back", this._theResManager);
                this.mnuFeedsBack.Text = fStr;
                this.catView.Visible = false;
                this.fView.Visible = false;
                this.cView.Visible = false;
                this.browser.Visible = true;
            }

            this.EnsureItemIndexInRange();
            Rss20Item item = this.currentChannel.Items[this.currentItemIndex];
            // An empty WebMaster falls back to the channel title, so the article header always has
            // a source name.
            string webMaster = this.currentChannel.WebMaster;
            if (webMaster == "")
            {
                webMaster = this.currentChannel.Title;
            }

            if (this._theConfig.ShowImages)
            {
                Cursor.Current = Cursors.WaitCursor;
            }

            // The HTML comes from Helper.Rss20ItemToHtmlString, using the item, its source name,
            // the channel's build date and the config.
            this.browser.Clear();
            this.browser.DocumentText = Helper.Rss20ItemToHtmlString(item, webMaster, this.currentChannel.LastBuildDate, this._theConfig);
            // With images off, Stop is called right after the text is set, halting any further
            // loading the page started.
            if (!this._theConfig.ShowImages)
            {
                this.browser.Stop();
            }
            // The item and its channel link change together. The link's NewItemCount drops by one
            // and both lists are marked dirty so their counts are redrawn.
            if (item.IsRead == false)
            {
                this.lblIndicator.Visible = true;
                item.IsRead = true;
                ((ChannelLink)this.fView.Items[this.currentChannelIndex].Tag).NewItemCount--;
                this.fViewDirty = true;
                this.catViewDirty = true;
                notSaveItem = true;

            }

            this.browser.Focus();

            // Files are written only when a read flag changed, so re-reading an item costs no disk
            // work.
            if (notSaveItem)
            {
                SmartRssFile.ChannelToFile(this.currentChannel, ((ChannelLink)this.fView.Items[this.currentChannelIndex].Tag).ChannelFileName, this._theConfig);
                this.feeds2.ToFile();
            }
        }

        /// <summary>
        /// Chooses by the category view's visibility, so a call from the item view or the browser
        /// lands on the channel list.
        /// </summary>
        private void ShowFeedsOrCategories()
        {
            if (this.catView.Visible)
            {
                ShowCategories();
            }
            else
            {
                ShowFeeds();
            }
        }
        		
		/// <summary>
		/// Invoke here is given an EventHandler, so these wrappers fit its (sender, e) signature
		/// and run the work on the UI thread for GetNewsTimerProc.
		/// </summary>
		private void InvokerShowFeedsOrCategories(object sender, System.EventArgs e)
		{
            ShowFeedsOrCategories();
		}

        private void InvokerChangeTitle(object sender, System.EventArgs e)
        {
            this.Text = "Retrieving news...";
        }

        /// <summary>
        /// Runs on the UI thread for each channel the timer fetched. Either path ends with
        /// _nextChannelEvent set: at once when there is no HTML to load, or through the hidden
        /// browser's DocumentCompleted after loading it.
        /// </summary>
        private void InvokeDoPreFetch(object sender, System.EventArgs e)
        {
            if (this.feeds2.PreFetchedHtml == "")
            {
                this._nextChannelEvent.Set();
                return;
            }

            // The hidden browser is created only once, by the first pre-fetch. It is kept off
            // screen and is used only to pull article images into the cache.
            if (this._preFetchBrowser == null)
            {
                this._preFetchBrowser = new OpenNETCF.Windows.Forms.WebBrowser();
                this._preFetchBrowser.Parent = this;
                this._preFetchBrowser.Bounds = this.ClientRectangle;
                this._preFetchBrowser.Visible = false;
                this._preFetchBrowser.DocumentCompleted += new OpenNETCF.Windows.Forms.WebBrowserDocumentCompletedEventHandler(this._preFetchBrowser_DocumentCompleted);
            }

            this._preFetchBrowser.Clear();
            this._preFetchBrowser.DocumentText = this.feeds2.PreFetchedHtml;
            // The HTML is cleared once handed to the browser, so a later call for a channel
            // without new HTML finds it empty and releases the timer thread at once.
            this.feeds2.PreFetchedHtml = "";
        }

        private void ShowSelectedCategory()
        {
            ShowFeeds();
        }
        
        /// <summary>
        /// Called once on load. It fills feeds2 from the data file and then shows whichever list
        /// the config selects, with both lists marked dirty so they are built fresh.
        /// </summary>
        private void FillFeedsViewFromFile()
        {
            Cursor.Current = Cursors.WaitCursor;
            
            try
            {
                feeds2.FromFile();
            }
            catch
            {
                // An unreadable data file is rebuilt from the .chn files, as a missing one is.
                this.tryReClaimLost();
            }

            this.fViewDirty = true;
            this.catViewDirty = true;
            if (this._theConfig.CategoryView)
            {
                this.ShowCategories();
            }
            else
            {
                this.ShowFeeds();
            }
            
            Cursor.Current = Cursors.Default;
        }

        /// <summary>
        /// Rebuilds channel links from the .chn files in the sub-data folder. The file name without
        /// folder and extension is the channel key. For example, "\\Data\\abc.chn" gives "abc".
        /// Channels with no items, or already in the list, are skipped. The list is sorted and saved
        /// afterwards.
        /// </summary>
        private void tryReClaimLost()
        {
            Cursor.Current = Cursors.WaitCursor;
            string[] sl = System.IO.Directory.GetFiles(_theConfig.SubDataPath + "\\", "*.chn");

            for (int i = 0; i < sl.Length; i++)
            {                
                // For \Data\abc.chn, st is 5 and ed is 9, so Substring(6, 3) gives abc. IndexOf
                // finds the first ".chn" in the path.
                int st = sl[i].LastIndexOf("\\");
                int ed = sl[i].IndexOf(".chn");
                string ff = sl[i].Substring(st+1, ed - st - 1);
                Rss20Channel fChannel = SmartRssFile.FileToChannel(ff, _theConfig);
                // The URL check keeps a channel already in the list from being added twice. An
                // item count of zero also skips the file.
                if (fChannel.Items.Count>0 && feeds2.Items.FindByUrl(fChannel.ChannelUrl) == -1)
                {
                    ChannelLink fLink = new ChannelLink();
                    fLink.ChannelFileName = ff;
                    fLink.ChannelUrl = fChannel.ChannelUrl;
                    fLink.Title = fChannel.Title;
                    fLink.NewItemCount = fChannel.NewItemCount;
                    fLink.TotalItemCount = fChannel.Items.Count;
                    fLink.PodcastShowCount = fChannel.PodcastShowCount;
                    feeds2.Items.Add(fLink);
                }
            }

            // Sorting happens once after the loop, and the list is saved even when nothing was
            // added.
            feeds2.Items.Sort();
            feeds2.ToFile();
            Cursor.Current = Cursors.Default;
        }


        /// <summary>
        /// The download list is opened with -2 and no category. The other podcast entry points pass
        /// -1, a list index, or -3 with a category name.
        /// </summary>
        private void showPodcastDownloadList()
        {
            SmartRss.PodCast.DownloadList fDL = new SmartRss.PodCast.DownloadList(this._theConfig, this._showManager, this.feeds2.Items, -2, null, this._theResManager);
            fDL.ShowDialog();
            fDL.Dispose();
            base.Focus();

        }


        /// <summary>
        /// Refreshes one channel, the one selected in the channel list. It does nothing when the
        /// feed list is empty or nothing is selected.
        /// </summary>
        private void GetNewsForChannel()
        {
            if (this.feeds2.Count == 0)
            {
                return;
            }

            int i = this.fView.SelectedIndex;
            if (i < 0)
            {
                return;
            }

            // The flag is set before the lock is taken, so a timer tick that arrives while
            // LockFeeds waits already skips its run.
            this._manualRetrieving = true;
            this.LockFeeds();

            ChannelLink fCL = (ChannelLink)fView.Items[i].Tag;
            ChannelLinkCollection fCol = new ChannelLinkCollection();
            fCol.Add(fCL);
            RetrieveFeeds fRssForm = new RetrieveFeeds(this._theConfig, this._theResManager, fCol, this.feeds2, false);
            fRssForm.ShowDialog();
            this.fViewDirty = true;
            this.catViewDirty = true;
            // Reselects the same row after the rebuild, so the refreshed channel stays
            // highlighted.
            this.currentChannelIndex = i;
            this.ShowFeeds();
            fRssForm = null;
            // Releases the monitor taken by LockFeeds; this Exit pairs with that enter on the UI
            // thread.
            Monitor.Exit(this.feeds2);
            this._manualRetrieving = false;
        }
        
        /// <summary>
        /// Refreshes every channel whose Category equals the selected category's name, then returns
        /// to the category list with the same row selected.
        /// </summary>
        private void GetNewsForSelectedCat()
        {
            if (this.feeds2.Count == 0)
            {
                return;
            }

            int i = this.catView.SelectedIndex;
            if (i < 0)
            {
                return;
            }

            this._manualRetrieving = true;
            this.LockFeeds();

            
            int j;
            string fCat = ((Category)this.catView.Items[i].Tag).CategoryName;
            ChannelLinkCollection fCol = new ChannelLinkCollection();
            // A linear pass over feeds2 collects the matching links. Channels with a different
            // category name are left out of this refresh.
            for (j = 0; j < this.feeds2.Count; j++)
            {
                if (this.feeds2[j].Category == fCat)
                {
                    fCol.Add(this.feeds2[j]);
                }
            }
            RetrieveFeeds fRssForm = new RetrieveFeeds(this._theConfig, this._theResManager, fCol, this.feeds2, false);
            fRssForm.ShowDialog();
            this.fViewDirty = true;
            this.catViewDirty = true;
            this.currentCategoryIndex = i;

            this.ShowCategories();
            fRssForm = null;
            Monitor.Exit(this.feeds2);
            this._manualRetrieving = false;
        }
        
        /// <summary>
        /// Refreshes all channels by giving the dialog feeds2.Items itself, then redisplays
        /// whichever list is visible.
        /// </summary>
        private void GetNewsForAllChannels(bool pAutoClose)
        {
            if (this.feeds2.Count == 0)
            {
                return;
            }

            this._manualRetrieving = true;
            this.LockFeeds();

            RetrieveFeeds fRssForm = new RetrieveFeeds(this._theConfig, this._theResManager, this.feeds2.Items, this.feeds2, pAutoClose);
            fRssForm.ShowDialog();
            // DoEvents lets messages queued while the dialog was open be handled before the list
            // is rebuilt.
            ApplicationEx.DoEvents();

            this.fViewDirty = true;
            this.catViewDirty = true;
            this.ShowFeedsOrCategories();
            fRssForm = null;
            Monitor.Exit(this.feeds2);
            this._manualRetrieving = false;
        }

        /// <summary>
        /// Deletes the selected channel after confirmation. The No button is the default, so a
        /// stray Enter keeps the channel.
        /// </summary>
        private void deleteChannel()
        {
            int i = this.fView.SelectedIndex;
            if (i != -1)
            {
                ChannelLink fLink = (ChannelLink)fView.Items[i].Tag;
                string fStr = "Are you sure to delete";
                string fTemp;
                fTemp = this._theResManager.GetString("msgSureToDelete." + this.currentLang);
                if (fTemp != null)
                {
                    fStr = fTemp;
                }
                // The localized question is followed by the quoted channel title on a new line.
                DialogResult fDR = MessageBox.Show(fStr + "\n\r\"" +fLink.Title+"\"?", "SmartRss", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2);
                if (fDR == DialogResult.No)
                {
                    return;
                }
                
                // The removal and the save happen under the feeds2 monitor, so a scheduled fetch
                // cannot write the list at the same moment.
                this.LockFeeds();
                feeds2.RemoveChannelLink(fLink);
                feeds2.ToFile();   
                Monitor.Exit(this.feeds2);
                // The index is pulled back when it falls past the end. For example, with 5
                // channels and index 4, deleting one leaves 4 channels and index 3. ShowFeeds
                // clamps again against the rows actually shown.
                if (this.currentChannelIndex > (this.feeds2.Count - 1))
                {
                    this.currentChannelIndex = this.feeds2.Count - 1;
                }
                this.fViewDirty = true;
                this.catViewDirty = true;
                this.ShowFeeds();
            }
        }


        /// <summary>
        /// Loads the channel file, sets every item read, writes it back and zeroes the link's
        /// new-item count. Callers must save feeds2 themselves for the count to persist.
        /// </summary>
        private void MarkChannelAsRead(ChannelLink pLink)
        {
            Rss20Channel fChannel = SmartRssFile.FileToChannel(pLink.ChannelFileName, this._theConfig);
            int i;
            for (i = 0; i < fChannel.Items.Count; i++)
            {
                fChannel.Items[i].IsRead = true;
            }
            SmartRssFile.ChannelToFile(fChannel, pLink.ChannelFileName, this._theConfig);
            pLink.NewItemCount = 0;
        }

        /// <summary>
        /// Works from the channel-list selection and then refreshes whichever of the channel list
        /// or item list is showing.
        /// </summary>
        private void MarkSelectedChannelAsRead()
        {
            int selIndex = this.fView.SelectedIndex;
            if (selIndex >= 0)
            {
                Cursor.Current = Cursors.WaitCursor;
                currentChannelIndex = selIndex;
                ChannelLink fLink = (ChannelLink)fView.Items[selIndex].Tag;
                MarkChannelAsRead(fLink);
                this.fViewDirty = true;
                this.catViewDirty = true;
                this.feeds2.ToFile();
                if (this.fView.Visible)
                {
                    this.ShowFeeds();
                }
                else
                {
                    // In the item view the cached channel is dropped so ShowChannel reloads it
                    // from the file just rewritten, showing the new read flags.
                    if (this.cView.Visible)
                    {
                        this.currentChannel = null;
                        this.ShowChannel();
                    }
                }
                
                Cursor.Current = Cursors.Default;
            }
        }

        /// <summary>
        /// Marks every channel in the selected category read, saves the feed list once at the end,
        /// and redisplays the category list on the same row.
        /// </summary>
        private void MarkSelectedCategoryAsRead()
        {
            int i = this.catView.SelectedIndex;
            if (i < 0)
            {
                return;
            }

            string fCat = ((Category)this.catView.Items[i].Tag).CategoryName;
            this.currentCategoryIndex = i;
            Cursor.Current = Cursors.WaitCursor;
            int i0;
            for (i0 = 0; i0 < this.feeds2.Count; i0++)
            {
                if (this.feeds2[i0].Category == fCat)
                {
                    MarkChannelAsRead(this.feeds2[i0]);
                }
            }
            this.fViewDirty = true;
            this.catViewDirty = true;
            this.feeds2.ToFile();
            

            Cursor.Current = Cursors.Default;
            this.ShowCategories();
        }


        /// <summary>
        /// Opens the edit dialog for the selected channel while holding the feeds2 monitor for the
        /// whole dialog.
        /// </summary>
        private void editChannel()
        {
            int i = this.fView.SelectedIndex;
            if (i != -1)
            {
                this.currentChannelIndex = i;
                ChannelLink fLink = (ChannelLink)fView.Items[i].Tag;
                this.LockFeeds();
                int fi;
                // The row index is mapped to the link's position in feeds2, because in category
                // view the channel list shows only a subset.
                fi = this.feeds2.FindIndex(fLink);

                FrmAddFeed fFAF = new FrmAddFeed("edit", this.feeds2, fi, this._theConfig, this._theResManager);
                fFAF.ShowDialog();
                Monitor.Exit(this.feeds2);
                this.fViewDirty = true;
                this.catViewDirty = true;
                this.ShowFeedsOrCategories();
            }
        }
        
        /// <summary>
        /// Toggles between category and flat channel views, saves the choice and starts again from
        /// the top of the chosen list. Any exception along the way is swallowed.
        /// </summary>
        private void switchViewMode()
        {
            try
            {
                this._theConfig.CategoryView = !this._theConfig.CategoryView;
                this.mnuCatView.Checked = this._theConfig.CategoryView;
                this._theConfig.SaveConfigToFile();
				MessageBox.Show("SmartRss demo will not save any setting changes, default settings will be restored on next start up.", "SmartRss", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1);
                // All three indexes are reset because positions from one mode do not carry over to
                // the other.
                this.currentCategoryIndex = 0;
                this.currentChannelIndex = 0;
                this.currentItemIndex = 0;

                if (this._theConfig.CategoryView)
                {
                    this.catViewDirty = true;
                    this.ShowCategories();
                }
                else
                {
                    this.currentCategory = null;
                    this.fViewDirty = true;
                    this.ShowFeeds();
                }
            }
            catch
            {
            }
        }

        /// <summary>
        /// The category dialog is seeded from the visible list: a category name from the category
        /// view, or otherwise a channel URL from the channel list. Both stay null when nothing is
        /// selected.
        /// </summary>
        private void ShowCategoryDlg()
        {
            string fChnUrl = null;
            string fCatName = null;
            if (this.catView.Visible)
            {
                if (this.catView.SelectedIndex >= 0)
                {
                    fCatName = ((Category)this.catView.Items[this.catView.SelectedIndex].Tag).CategoryName;
                }
            }
            else
            {
                if (this.fView.SelectedIndex >= 0)
                {
                    fChnUrl = ((ChannelLink)this.fView.Items[this.fView.SelectedIndex].Tag).ChannelUrl;
                }
            }

            FrmCatAssignChannel fCCh = new FrmCatAssignChannel(this.feeds2, this._theConfig, this._theResManager, fChnUrl, fCatName);
            fCCh.ShowDialog();
            // A change in the number of categories rebuilds the category rows at once and
            // relocates the current category by name. Otherwise the dialog's Dirty flag decides
            // whether the next show rebuilds them.
            if (this.feeds2.Categories.Count != this.catView.Items.Count)
            {
                this.catView.Items.Clear();
                this.catView.AddCategories();
                this.currentCategoryIndex = this.catView.FindIndexByCatName(this.currentCategory);
            }
            else
            {
                this.catViewDirty = fCCh.Dirty;
            }
            this.fViewDirty = fCCh.Dirty;
            this.ShowFeedsOrCategories();
        }

        /// <summary>
        /// Every entry is disabled first and then re-enabled by view: All channels needs at least
        /// one feed, Current category needs a category selection, and Current channel needs a
        /// channel-list selection.
        /// </summary>
        private void SetupGetNewsMenu()
        {
            this.mnuAllChannels.Enabled = false;
            this.mnuGetNewsCat.Enabled = false;
            this.mnuSelectedChannels.Enabled = false;

            if (this.feeds2.Count == 0)
            {
                return;
            }
            this.mnuAllChannels.Enabled = true;

            if (this.catView.Visible)
            {
                if (this.catView.SelectedIndex >= 0)
                {
                    this.mnuGetNewsCat.Enabled = true;
                }
            }
            else
            {
                if (this.fView.Visible)            
                {
                    if (this.fView.SelectedIndex >= 0)
                    {
                        this.mnuSelectedChannels.Enabled = true;
                    }
                }
                else
                {
                    // In the item view the channel-list selection is still the channel being
                    // shown, so it is what Current channel refreshes.
                    if (this.cView.Visible)
                    {
                        if (this.fView.SelectedIndex >= 0)
                        {
                            this.mnuSelectedChannels.Enabled = true;
                        }
                    }
                }

            }
            
        }

        /// <summary>
        /// Add is always on. Edit and Delete need a selected channel with the channel list showing.
        /// Mark channel as read also works from the item view. Mark category as read needs a
        /// category selection, and Categories is offered only in category view.
        /// </summary>
        private void SetupSubscriptionsMenu()
        {
            this.feeds_new.Enabled = true;
            this.Feeds_Edit.Enabled = false;
            this.Feeds_Delete.Enabled = false;
            this.Feeds_AllRead.Enabled = false;
            this.menuCategoryAsRead.Enabled = false;
            this.mnuCategory.Enabled = this._theConfig.CategoryView;

            if (this.fView.Visible || this.cView.Visible)
            {
                int idx = this.fView.SelectedIndex;
                if (idx >= 0)
                {
                    if (this.fView.Visible)
                    {
                        this.Feeds_Edit.Enabled = true;
                        this.Feeds_Delete.Enabled = true;
                    }
                    this.Feeds_AllRead.Enabled = true;
                }
            }
            else
            {
                if (this.catView.Visible)
                {
                    int idx = this.catView.SelectedIndex;
                    if (idx >= 0)
                    {
                        this.menuCategoryAsRead.Enabled = true;
                    }
                }
                
            }

        }

        /// <summary>
        /// Same reset-then-enable pattern as the other menus. The three item entries depend on the
        /// podcast state of the selected or displayed item.
        /// </summary>
        private void SetupPodcastMenu()
        {
            this.mnuItemPlay.Enabled = false;
            this.mnuItemDownload.Enabled = false;
            this.mnuItemDelete.Enabled = false;
            this.mnuPodcastsAll.Enabled = false;
            this.mnuPodcastsSelected.Enabled = false;
            this.mnuPodcastsSelectedCat.Enabled = false;

            if (this.feeds2.Count == 0)
            {
                return;
            }

            this.mnuPodcastsAll.Enabled = true;

            if (this.catView.Visible)
            {
                if (this.catView.SelectedIndex >= 0)
                {
                    this.mnuPodcastsSelectedCat.Enabled = true;
                }
            }
            else
            {
                if (this.fView.Visible || this.cView.Visible)
                {
                    if (this.fView.SelectedIndex >= 0)
                    {
                        this.mnuPodcastsSelected.Enabled = true;
                    }
                }
            }

            // The download-list entry is set after the empty-list check, so with no feeds it keeps
            // its previous state.
            this.mnuPodcastDownload.Enabled = (this._showManager.Shows.Count>0);

            // In the browser, the displayed item is currentItemIndex; in the item view, it is the
            // row selection. Either way the item is read from the item view's rows, which still
            // hold the current channel while the browser shows.
            if (this.cView.Visible || this.browser.Visible)
            {
                int currentChannelViewIndex;
                if (this.browser.Visible)
                {
                    currentChannelViewIndex = this.currentItemIndex;
                }
                else
                {
                    currentChannelViewIndex = this.cView.SelectedIndex;
                }

                if (currentChannelViewIndex >= 0)
                {
                    Rss20Item fSelectedIt = (Rss20Item)this.cView.Items[currentChannelViewIndex].Tag;
                    SmartRss.PodCast.PodcastShow fShow = this._showManager.FindShowByRssItem(fSelectedIt);
                    // An item with no known show can only be downloaded, and only when the manager
                    // finds a podcast in it. A known show can be played or deleted as the manager
                    // allows.
                    if (fShow == null)
                    {
                        this.mnuItemDownload.Enabled = this._showManager.DoesItemContainPodcast(fSelectedIt);
                    }
                    else
                    {
                        this.mnuItemPlay.Enabled = this._showManager.CanShowBePlayed(fShow);
                        this.mnuItemDelete.Enabled = this._showManager.CanShowBeDeleted(fShow);
                    }
                }
            }
        }

        /// <summary>
        /// Runs the add wizard under the feeds2 monitor with manual retrieval flagged, and rebuilds
        /// the lists only if the wizard reports a change.
        /// </summary>
        private void AddChannel()
        {
            this._manualRetrieving = true;
            this.LockFeeds();
            FormAddWizard formAdd = new FormAddWizard(feeds2, this._theConfig, this._theResManager);
            formAdd.ShowDialog();

            this.fViewDirty = formAdd.Dirty;
            this.catViewDirty = formAdd.Dirty;
            this.ShowFeedsOrCategories();
            formAdd = null;
            Monitor.Exit(this.feeds2);
            this._manualRetrieving = false;
        }

        /// <summary>
        /// The success message reports DataPath\SmartRss.opml as the location. Any exception from
        /// the export is caught and reported with a localized failure message.
        /// </summary>
        private void ExportToOpml()
        {
            try
            {
                this.feeds2.ToOpmlFile();
                string fMsg = "File exported at: ";
                fMsg = Helper.GetLocalizedString("msgFileExported", this.currentLang, fMsg, this._theResManager);
                fMsg = fMsg + " " + this._theConfig.DataPath + "\\SmartRss.opml";
                MessageBox.Show(fMsg, "SmartRss", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1);
            }
            catch
            {
                string fMsg = "Opml exporting failed.";
                fMsg = Helper.GetLocalizedString("msgFileExportFailed", this.currentLang, fMsg, this._theResManager);

                MessageBox.Show(fMsg, "SmartRss", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1);
            }
        }


        /// <summary>
        /// The download list is opened with -1 and no category.
        /// </summary>
        private void ScanAllChannelForPodcasts()
        {
            SmartRss.PodCast.DownloadList fDL = new SmartRss.PodCast.DownloadList(this._theConfig, this._showManager, this.feeds2.Items, -1, null, this._theResManager);
            fDL.ShowDialog();
            fDL.Dispose();
        }

        /// <summary>
        /// The list is opened with the feeds2 index of the selected channel, mapped through
        /// FindIndex from the channel-list row.
        /// </summary>
        private void ScanSelectedChannelForPodcasts()
        {
            ChannelLink fLink = (ChannelLink)this.fView.Items[this.fView.SelectedIndex].Tag;
            int fIdx = this.feeds2.FindIndex(fLink);
            SmartRss.PodCast.DownloadList fDL = new SmartRss.PodCast.DownloadList(this._theConfig, this._showManager, this.feeds2.Items, fIdx, null, this._theResManager);
            fDL.ShowDialog();
            fDL.Dispose();

        }

        private void ScanSelectedCatForPodcasts()
        {
            int i = this.catView.SelectedIndex;
            if (i < 0)
            {
                return;
            }
            string fCat = ((Category)this.catView.Items[i].Tag).CategoryName;


            // The list is opened with -3 and the selected category's name.
            SmartRss.PodCast.DownloadList fDL = new SmartRss.PodCast.DownloadList(this._theConfig, this._showManager, this.feeds2.Items, -3, fCat, this._theResManager);
            fDL.ShowDialog();
            fDL.Dispose();

        }

        /// <summary>
        /// Enter opens the selected channel, starting at its first item. 2 and 5 move to the
        /// previous or next category's channels.
        /// </summary>
        private void HandleFViewKeys(Keys pKeyCode)
        {
            switch (pKeyCode)
            {
                case Keys.Return:
                    int i = this.fView.SelectedIndex;
                    if (i != -1)
                    {
                        // Clearing the cache makes ShowChannel load the newly chosen channel from
                        // its file.
                        this.currentChannel = null;
                        this.currentChannelIndex = i;
                        this.currentItemIndex = 0;
                        this.ShowChannel();
                    }
                    break;
                case Keys.D2:
                    this.ShowPreviousCategoryFeeds();
                    break;
                case Keys.D5:
                    this.ShowNextCategoryFeeds();
                    break;
            }
        }

        /// <summary>
        /// The index is only moved here; ShowFeeds clamps it in category view. For example, at
        /// index 0, pressing 2 gives -1, which is clamped back to 0, so the list does not wrap.
        /// </summary>
        private void ShowPreviousCategoryFeeds()
        {
            currentCategoryIndex--;
            this.fViewDirty = true;
            ShowFeeds();
        }

        private void ShowNextCategoryFeeds()
        {
            currentCategoryIndex++;
            this.fViewDirty = true;
            ShowFeeds();
        }

		/// <summary>
		/// Enter shows the selected item in the browser. 2 and 5 move to the previous or next
		/// channel's items.
		/// </summary>
		private void HandleCViewKeys(Keys pKeyCode)
		{
			switch (pKeyCode)
			{
				case Keys.Return:
					int i = this.cView.SelectedIndex;
					if (i != -1)
					{
						this.currentItemIndex = i;
						this.ShowItem();
					}
					break;
				case Keys.D2:
					this.ShowPreviousChannelItems();
					break;
				case Keys.D5:
					this.ShowNextChannelItems();
					break;
			}
        }

        /// <summary>
        /// Decrementing past the first row is clamped by ShowChannel, which reloads the channel
        /// because the cache is cleared. The channel list's own selection is not moved.
        /// </summary>
        private void ShowPreviousChannelItems()
        {
            currentChannelIndex--;
            currentItemIndex = 0;
            this.currentChannel = null;
            this.ShowChannel();
        }

        private void ShowNextChannelItems()
        {            
            currentChannelIndex++;
            currentItemIndex = 0;
            this.currentChannel = null;
            this.ShowChannel();
        }

        /// <summary>
        /// Clamps the index into 0 to Count - 1, lower bound first. On an empty list the upper
        /// check wins and leaves -1, so callers test Count before using the index. The channel and
        /// item versions below follow the same rule.
        /// </summary>
        private void EnsureCategoryIndexInRange()
        {
            if (this.currentCategoryIndex < 0)
            {
                this.currentCategoryIndex = 0;
            }
            if (this.currentCategoryIndex > this.catView.Items.Count - 1)
            {
                this.currentCategoryIndex = this.catView.Items.Count - 1;
            }
        }

        private void EnsureChannelIndexInRange()
        {
            if (this.currentChannelIndex < 0)
            {
                this.currentChannelIndex = 0;
            }
            if (this.currentChannelIndex > this.fView.Items.Count - 1)
            {
                this.currentChannelIndex = this.fView.Items.Count - 1;
            }
        }

        private void EnsureItemIndexInRange()
        {
            if (this.currentItemIndex < 0)
            {
                this.currentItemIndex = 0;
            }
            if (this.currentItemIndex > this.cView.Items.Count - 1)
            {
                this.currentItemIndex = this.cView.Items.Count - 1;
            }            
        }

        /// <summary>
        /// Moves one article along and lets ShowItem clamp it. On the last item the article is
        /// simply shown again.
        /// </summary>
        private void MoveToNextArticle()
        {
            currentItemIndex++;
            ShowItem();
        }

        private void MoveToPreviousArticle()
        {
            currentItemIndex--;
            ShowItem();
        }

        /// <summary>
        /// Plays the show matched to the displayed or selected item. The index is picked as in
        /// SetupPodcastMenu, which enables this entry only when a show exists and can be played.
        /// </summary>
        private void PlayPodcast()
        {
            int currentChannelViewIndex;
            if (this.browser.Visible)
            {
                currentChannelViewIndex = this.currentItemIndex;
            }
            else
            {
                currentChannelViewIndex = this.cView.SelectedIndex;
            }

            if (currentChannelViewIndex >= 0)
            {
                Rss20Item fSelectedIt = (Rss20Item)this.cView.Items[currentChannelViewIndex].Tag;
                SmartRss.PodCast.PodcastShow fShow = this._showManager.FindShowByRssItem(fSelectedIt);
                SmartRss.PodCast.ShowManager.PlayShow(fShow);
            }
        }

        /// <summary>
        /// Queues the item's podcast through the show manager and repaints the item view, pumping
        /// messages so the change appears at once.
        /// </summary>
        private void DownloadPodcast()
        {
            int currentChannelViewIndex;
            if (this.browser.Visible)
            {
                currentChannelViewIndex = this.currentItemIndex;
            }
            else
            {
                currentChannelViewIndex = this.cView.SelectedIndex;
            }

            if (currentChannelViewIndex >= 0)
            {
                Rss20Item fSelectedIt = (Rss20Item)this.cView.Items[currentChannelViewIndex].Tag;
                this._showManager.AddShowToDownloadListFromRssItem(fSelectedIt);
                this.cView.Invalidate();
                ApplicationEx.DoEvents();
            }
        }

        /// <summary>
        /// Asks the show manager to delete the matched show and its file, passing true as the
        /// second argument.
        /// </summary>
        private void DeletePodcastFile()
        {
            int currentChannelViewIndex;
            if (this.browser.Visible)
            {
                currentChannelViewIndex = this.currentItemIndex;
            }
            else
            {
                currentChannelViewIndex = this.cView.SelectedIndex;
            }

            if (currentChannelViewIndex >= 0)
            {
                Rss20Item fSelectedIt = (Rss20Item)this.cView.Items[currentChannelViewIndex].Tag;
                SmartRss.PodCast.PodcastShow fShow = this._showManager.FindShowByRssItem(fSelectedIt);
                this._showManager.DeletePodcastAndFile(fShow, true);
            }

        }


        /// <summary>
        /// Back in the browser first uses the browser's own history. With none, the single history
        /// entry returns to the article, and failing that it returns to the item list. From the
        /// item list it goes to the channel list, and from the channel list to the category list.
        /// </summary>
        private void NavBack()
        {
            if (this.browser.Visible)
            {
                Cursor.Current = Cursors.WaitCursor;
                // A followed link leaves browser history; after GoBack reaches the article, the
                // next press takes the branch below.
                if (!this.browser.CanGoBack)
                {
                    if (this.browserHistory.Count > 0)
                    {
                        this.ShowItem();
                        this.browserHistory.Pop();
                    }
                    else
                    {
                        this.ShowChannel();
                    }                    
                }
                else
                {
                    this.browser.GoBack();
                }

                Cursor.Current = Cursors.Default;
            }
            else
            {
                // The channel-list branch is reachable only in category view, since ShowFeeds
                // disables Back otherwise.
                if (this.cView.Visible)
                {
                    ShowFeeds();
                }
                else
                {
                    if (this.fView.Visible)
                    {
                        ShowCategories();
                    }
                }
            }
        }

        #endregion

        #region Other Events
        /// <summary>
        /// Timers are re-armed only when the dialog closes with OK, so a cancelled dialog keeps the
        /// current schedule.
        /// </summary>
        private void ShowScheduleSettings()
        {
            ScheduleSettings fSetting = new ScheduleSettings(this._theConfig, this._theResManager);
            DialogResult r = fSetting.ShowDialog();
            if (r == DialogResult.OK)
            {
                SetupTimers();
                MessageBox.Show("SmartRss demo will not save any setting changes, default settings will be restored on next start up.", "SmartRss", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1);
            }
        }
        /// <summary>
        /// Takes feeds2 for a job on the UI thread that changes the feed list. A scheduled fetch
        /// holds it until its run ends; the UI keeps running meanwhile, as that run invokes on it.
        /// </summary>
        private void LockFeeds()
        {
            // Each pass waits up to 50 ms and then pumps messages with DoEvents. Pumping lets a
            // scheduled run finish: GetNewsTimerProc holds feeds2 while calling Invoke, which
            // needs this thread, so a plain blocking Enter would leave each side waiting on the
            // other. Monitor is re-entrant, so a nested call on this thread succeeds at once and
            // needs its own Exit.
            while (!Monitor.TryEnter(this.feeds2, 50))
            {
                ApplicationEx.DoEvents();
            }
        }

        /// <summary>
        /// Timer callback for scheduled news. It runs on a thread-pool thread, so every UI change
        /// goes through Invoke. It skips the whole run while a manual retrieval dialog has
        /// _manualRetrieving set or a UI job holds feeds2, and holds feeds2 itself until the run
        /// ends, so the two never change or save the list at the same time.
        /// </summary>
        private void GetNewsTimerProc(object pObj)
        {
            // A manual dialog may be waiting in LockFeeds or may hold the lock. Either way the
            // tick is dropped rather than queued, and the next one comes a full period later.
            if (this._manualRetrieving)
            {
                return;
            }
            // The non-blocking TryEnter makes a tick that meets a UI job return at once instead of
            // tying up a pool thread.
            if (this.feeds2.Count == 0 || !Monitor.TryEnter(this.feeds2))
            {
                return;
            }
            // The title change marks that a scheduled fetch is running.
            // InvokerShowFeedsOrCategories later replaces it.
            this.Invoke(new EventHandler(this.InvokerChangeTitle));

            bool hasNews = false;
            for (int i = 0; i < this.feeds2.Count; i++)
            {
                // Channels are fetched one by one by index. A true result is counted as news and,
                // with pre-fetch on, triggers loading that channel's pre-fetch HTML before the
                // next channel.
                bool rslt = this.feeds2.SilentRetrieveChannel(i);
                if (rslt)
                {
                    hasNews = true;
                }

                if (this._theConfig.PreFetchImages)
                {
                    if (rslt)
                    {
                        this.Invoke(new EventHandler(this.InvokeDoPreFetch));                        
                        // Blocks this pool thread until the UI side sets the event, either at once
                        // for empty HTML or when the hidden browser finishes loading.
                        this._nextChannelEvent.WaitOne();
                    }
                }
            }

            // The list is sorted and saved only when some channel returned true. The views are
            // redisplayed after every run either way.
            if (hasNews)
            {
                this.feeds2.Items.Sort();
                this.feeds2.ToFile();
                this.fViewDirty = true;
                this.catViewDirty = true;
            }

            // Redisplay goes through Invoke on the UI thread; the monitor is released only
            // afterwards, so UI jobs waiting in LockFeeds resume after the view is rebuilt.
            this.Invoke(new EventHandler(this.InvokerShowFeedsOrCategories));
            Monitor.Exit(this.feeds2);
        }

        /// <summary>
        /// Runs daily, a few minutes after the configured start time. It replaces the registered
        /// program start with one for the same time on the next day.
        /// </summary>
        private void SetTriggerTimerProc(object pObj)
        {
            string fStr = System.DateTime.Now.ToString("yyyy/MM/dd ") + this._theConfig.StartAppTime;
            System.DateTime reboot = System.DateTime.Parse(fStr);
            // Today's start time has already passed when this runs, so one day is added. For
            // example, with StartAppTime 07:00 and the callback at 07:05, the next start is 07:00
            // tomorrow.
            reboot = reboot.AddDays(1);
            // A positive handle means an earlier registration exists, so it is cleared before the
            // new one is made.
            if (this._theConfig.StartAppTriggerHandle > 0)
            {
                UserNotifications.ClearNotification(this._theConfig.StartAppTriggerHandle);
                this._theConfig.StartAppTriggerHandle = 0;
            }

            try
            {
                string streamPath;
                // The program path is built from the folder of the running assembly's first module
                // plus SmartRss.exe.
                streamPath = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().GetModules()[0].FullyQualifiedName) + "\\SmartRss.exe";
                this._theConfig.StartAppTriggerHandle = UserNotifications.RunApplication(streamPath, "", reboot);
            }
            catch
            {
            }
            finally
            {
                // The config is saved whether or not the registration succeeded, so the stored
                // handle is either the new one or zero.
                this._theConfig.SaveConfigToFile();
            }
        }

        /// <summary>
        /// With scheduling on, it arms the news timer on the next hour at ScheduleMinute, repeating
        /// every ScheduleHour hours, and arms or clears the daily start trigger. With scheduling
        /// off it stops both timers and clears any registered start. Calling it again re-arms
        /// existing timers through Change.
        /// </summary>
        private void SetupTimers()
        {

            if (this._theConfig.UseSchedule)
            {
                // Builds today's date, the current hour and the configured minute. For example, at
                // 14:37 with minute 15 this is 14:15, already past, so the next run is 15:15 and
                // the due time is 38 minutes.
                string fStr = System.DateTime.Now.ToString("yyyy/MM/dd HH:");
                fStr = fStr + this._theConfig.ScheduleMinute.ToString() + ":00";
                System.DateTime nextRun = System.DateTime.Parse(fStr);

                if (System.DateTime.Now >= nextRun)
                {
                    nextRun = nextRun.AddHours(1);
                }

                System.TimeSpan dueTime = nextRun - System.DateTime.Now;
                // The period is ScheduleHour converted to milliseconds. For example, 3 hours gives
                // 3 * 60 * 60 * 1000 = 10,800,000.
                long period = (long)this._theConfig.ScheduleHour * 60 * 60 * 1000;

                if (_getNewsTimer == null)
                {
                    _getNewsTimer = new System.Threading.Timer(new TimerCallback(GetNewsTimerProc), null, (long)dueTime.TotalMilliseconds, period);
                }
                else
                {
                    _getNewsTimer.Change((long)dueTime.TotalMilliseconds, period);
                }

                // The program start is registered for StartAppTime, moved to tomorrow if today's
                // time has passed. The trigger timer is due five minutes after the start time and
                // then daily, so SetTriggerTimerProc renews the registration once a day.
                if (this._theConfig.StartApp)
                {
                    fStr = System.DateTime.Now.ToString("yyyy/MM/dd ") + this._theConfig.StartAppTime;
                    nextRun = System.DateTime.Parse(fStr);
                    System.DateTime reboot = nextRun;
                    if (System.DateTime.Now >= reboot)
                    {
                        reboot = reboot.AddDays(1);
                    }
                    // For example, with StartAppTime 07:00 and now 06:58, the start registers for
                    // 07:00 today and the trigger timer is due at 07:05, seven minutes away.
                    nextRun = nextRun.AddMinutes(5);


                    if (System.DateTime.Now >= nextRun)
                    {
                        nextRun = nextRun.AddDays(1);
                    }

                    dueTime = nextRun - System.DateTime.Now;
                    // One day in milliseconds, 86,400,000.
                    period = 24 * 60 * 60 * 1000;

                    if (_setTriggerTimer == null)
                    {
                        _setTriggerTimer = new System.Threading.Timer(new TimerCallback(SetTriggerTimerProc), null, (long)dueTime.TotalMilliseconds, period);
                    }
                    else
                    {
                        _setTriggerTimer.Change((long)dueTime.TotalMilliseconds, period);
                    }

                    // The old registration is cleared before a new one is made, and the config is
                    // saved in the finally block so a failed registration leaves the handle at
                    // zero.
                    if (this._theConfig.StartAppTriggerHandle > 0)
                    {
                        UserNotifications.ClearNotification(this._theConfig.StartAppTriggerHandle);
                        this._theConfig.StartAppTriggerHandle = 0;
                    }

                    try
                    {
                        string streamPath;
                        streamPath = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().GetModules()[0].FullyQualifiedName) + "\\SmartRss.exe";
                        this._theConfig.StartAppTriggerHandle = UserNotifications.RunApplication(streamPath, "", reboot);
                    }
                    catch
                    {
                        
                    }
                    finally
                    {
                        this._theConfig.SaveConfigToFile();
                    }
                }
                else
                {
                    // With start-at-time off, any earlier registration is cleared. The config is
                    // saved only when there was one to clear.
                    if (this._theConfig.StartAppTriggerHandle > 0)
                    {
                        UserNotifications.ClearNotification(this._theConfig.StartAppTriggerHandle);
                        this._theConfig.StartAppTriggerHandle = 0;
                        this._theConfig.SaveConfigToFile();
                    }
                }
            }
            else
            {
                // The schedule is off, so the timers are stopped and the pre-fetch browser
                // reference is dropped. The next pre-fetch creates a new one.
                StopTimers();
                this._preFetchBrowser = null;
                if (this._theConfig.StartAppTriggerHandle > 0)
                {
                    UserNotifications.ClearNotification(this._theConfig.StartAppTriggerHandle);
                    this._theConfig.StartAppTriggerHandle = 0;
                    this._theConfig.SaveConfigToFile();
                }
                
            }
        }

        /// <summary>
        /// Stops and disposes whichever timers exist and nulls them, so SetupTimers creates fresh
        /// ones next time. Calling it with no timers does nothing.
        /// </summary>
        private void StopTimers()
        {
            if (_getNewsTimer != null)
            {
                // Change(-1, -1) sets both the due time and the period to infinite, so the timer
                // stops signalling before it is disposed.
                _getNewsTimer.Change(-1, -1);
                _getNewsTimer.Dispose();
                _getNewsTimer = null;
            }

            if (_setTriggerTimer != null)
            {
                _setTriggerTimer.Change(-1, -1);
                _setTriggerTimer.Dispose();
                _setTriggerTimer = null;
            }
        }

        #endregion                

    }
}
