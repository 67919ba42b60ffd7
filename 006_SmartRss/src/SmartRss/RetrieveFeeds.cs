/*
 * Downloads a list of RSS channels on a background thread and shows each channel's progress in a
 * list view. Load calls StartDownload, which starts DoRetrieveProc on a worker thread and a 500 ms
 * timer that keeps repainting the view. The worker updates the ChannelRetrieveStatus object stored
 * in each view item and uses Invoke for work that must run on the UI thread: scrolling to the
 * current item, image pre-fetch and the final menu update. When pre-fetch is on, the worker blocks
 * on _nextChannelEvent until the hidden browser finishes loading. Stop only clears _retrieving, so
 * the feed being read still completes, and the merged items are sorted and saved after the loop
 * ends.
 */
using System;
using System.Data;
using System.Drawing;
using System.Text;
using System.Windows.Forms;
using System.Threading;
using Microsoft.Win32;
using OpenNETCF.Windows.Forms;
using System.Resources;

namespace SmartRss
{
	/// <summary>
	/// Retrieves the selected feeds and shows the progress of each one.
	/// </summary>
	public class RetrieveFeeds : System.Windows.Forms.Form
	{
		private ChannelLinkCollection feedsToBeRetrieved;
		private Feeds2 oldFeeds;
		private MainMenu mainMenu1;
		private MenuItem mnuDone;
		private ResourceManager _resManager;
		private SmartRssConfig _config;
		private bool _autoClose;
		private bool _hasError;
		private bool _dirty;
		private RetrieveFeedsView statusView = new RetrieveFeedsView();
		private MenuItem mnuStop;
		/// <summary>
		/// Shared by the UI thread (Stop sets it false) and the worker, which reads it once before
		/// each channel.
		/// </summary>
		private bool _retrieving = false;
		private ChannelRetrieveStatus _currentStatusItem = null;
		/// <summary>
		/// Passed through a field because InvokerEnsureVisible, as an EventHandler, takes no index
		/// argument.
		/// </summary>
		private int _currentIndex;
		private System.Windows.Forms.Timer refreshTimer;
		protected OpenNETCF.Windows.Forms.WebBrowser _browser = null;
		/// <summary>
		/// One Set releases one WaitOne in DoRetrieveProc. It is set either by DocumentCompleted or
		/// directly when there is no HTML to load.
		/// </summary>
		protected AutoResetEvent _nextChannelEvent = new AutoResetEvent(false);

		public RetrieveFeeds(SmartRssConfig c, ResourceManager pResManager, ChannelLinkCollection pFeedsToBeRetrieved, Feeds2 pOldFeeds, bool pAutoClose)
		{
			InitializeComponent();
			
			statusView.Parent = this;
			statusView.Font = this.Font;
			statusView.Bounds = base.ClientRectangle;

			_resManager = pResManager;
			_config = c;
			this.oldFeeds = pOldFeeds;
			this._autoClose = pAutoClose;
			this.feedsToBeRetrieved = pFeedsToBeRetrieved;

			statusView.AddChannelLinks(pFeedsToBeRetrieved, this._config.Lang);

			// The browser exists only when pre-fetch is enabled, and InvokeDoPreFetch is reached
			// only under the same setting.
			if (_config.PreFetchImages)
			{
				_browser = new OpenNETCF.Windows.Forms.WebBrowser();
				_browser.Parent = this;
				_browser.Bounds = base.ClientRectangle;
				_browser.Visible = false;
				_browser.DocumentCompleted += new OpenNETCF.Windows.Forms.WebBrowserDocumentCompletedEventHandler(this.Browser_DocumentCompleted);
			}

			Helper.TranslateForm(this, _resManager, this._config.Lang);
		}

		protected override void Dispose(bool disposing)
		{
			_browser = null;
			base.Dispose(disposing);
		}

		private void InitializeComponent()
		{
			this.mainMenu1 = new MainMenu();
			this.mnuDone = new MenuItem();
			this.mnuStop = new MenuItem();
			this.refreshTimer = new System.Windows.Forms.Timer();

			this.mainMenu1.MenuItems.Add(this.mnuDone);
			this.mainMenu1.MenuItems.Add(this.mnuStop);
			// 
			// mnuDone
			// 
			this.mnuDone.Enabled = false;
			this.mnuDone.Text = "Done";
			this.mnuDone.Click += new System.EventHandler(this.menuItem1_Click);
			// 
			// mnuStop
			// 
			this.mnuStop.Enabled = false;
			this.mnuStop.Text = "Stop";
			this.mnuStop.Click += new System.EventHandler(this.mnuStop_Click);

			// 
			// refreshTimer
			// 
			this.refreshTimer.Interval = 500;
			this.refreshTimer.Tick += new System.EventHandler(this.refreshTimer_Tick);

			this.Font = new System.Drawing.Font("Nina", 9.75F, System.Drawing.FontStyle.Regular);
			
			this.Menu = this.mainMenu1;
			this.Text = "SmartRss";
			this.Load += new System.EventHandler(this.RetrieveFeeds_Load);
		}

		public ChannelLinkCollection FeedsToBeRetrieved
		{
			get{ return this.feedsToBeRetrieved;}
			set{ this.feedsToBeRetrieved = value;}
		}

		public Feeds2 OldFeeds
		{
			get{ return this.oldFeeds;}
			set{ this.oldFeeds = value;}
		}

		public bool HasError
		{
			get{ return this._hasError; }
			set{ this._hasError = value; }
		}

		public bool Dirty
		{
			get{ return _dirty;}
			set{ _dirty = value;}
		}
		
		private void RetrieveFeeds_Load(object sender, System.EventArgs e)
		{
			StartDownload();
		}

		private void menuItem1_Click(object sender, System.EventArgs e)
		{
			Close();
		}

		private void Browser_DocumentCompleted(object sender, OpenNETCF.Windows.Forms.WebBrowserDocumentCompletedEventArgs e)
		{
			_nextChannelEvent.Set();
		}

		/// <summary>
		/// Retrieve the feed of RSS channels 
		/// </summary>
		public void DoRetrieveProc()
		{
			Cursor.Current = Cursors.WaitCursor;

			// The stop flag is tested at the top of each pass, so a stop that arrives mid-channel
			// takes effect at the next channel.
			for(int i=0; i<feedsToBeRetrieved.Count; i++)
			{
				if (!_retrieving)
				{
					break;
				}

				_currentIndex = i;
				this.Invoke(new EventHandler(this.InvokerEnsureVisible));
				// The cast relies on each view item's Tag holding a ChannelRetrieveStatus, with
				// item i corresponding to feed i.
				ChannelRetrieveStatus statusItem = (ChannelRetrieveStatus) statusView.Items[i].Tag;
				_currentStatusItem = statusItem;
				statusItem.State = RetrieveState.Retrieving;
				
				string retrieve = "Retrieving...";
				string localText = this._resManager.GetString("msgRetrieving." + this._config.Lang);
				if (localText != null)
				{
					retrieve = localText;
				}
				statusItem.Message = retrieve;

				int oldNumOfItems = oldFeeds.Items.Count;

				try
				{
					Rss20Reader rssReader = new SmartRss.Rss20Reader(this.feedsToBeRetrieved[i].ChannelUrl);
					Rss20Channel channel= rssReader.Read();
					// The returned count of fresh items drives the dirty flag, the pre-fetch
					// decision and the status message.
					int freshItemCount = oldFeeds.AddChannel(channel, feedsToBeRetrieved[i].Category);

					if (freshItemCount > 0)
					{
						_dirty = true;
					}

					if (_config.PreFetchImages && freshItemCount > 0)
					{
						this.Invoke(new EventHandler(this.InvokeDoPreFetch));
						// Blocks this worker thread until the browser signals completion, so
						// pre-fetched pages load one channel at a time.
						_nextChannelEvent.WaitOne();
					}

					statusItem.State = RetrieveState.Succeed;
					statusItem.NewItemCount = freshItemCount;
					// Only counts above 1 use the plural fallback, so 3 gives "3 new posts
					// retrieved." and 0 gives "0 new post retrieved.".
					if (freshItemCount>1)
					{
						string np = "new posts retrieved.";
						localText = this._resManager.GetString("msgRetrieved." + this._config.Lang);
						if (localText != null)
						{
							np = localText;
						}						
						statusItem.Message = freshItemCount.ToString() + " " + np;
					}
					else
					{
						string mp = "new post retrieved.";
						localText = this._resManager.GetString("msgRetrieved." + this._config.Lang);
						if (localText != null)
						{
							mp = localText;
						}						
						statusItem.Message = freshItemCount.ToString() + " " + mp;
					}
				}
				catch (Exception ewe)
				{
					statusItem.State = RetrieveState.Failed;
					statusItem.Message = ewe.Message;
					_hasError = true;
				}				
			}

			// Runs even after Stop, so the channels finished so far are still sorted and written
			// out.
			oldFeeds.Items.Sort();
			oldFeeds.ToFile();
			Cursor.Current = Cursors.Default;
			this.Invoke(new EventHandler(this.InvokerUpdateUi));
		}

		private void StartDownload()
		{
			if (!_retrieving)
			{
				// The flag guards against starting a second worker thread.
				_retrieving = true;
				Thread retrievethread = new Thread(new ThreadStart(DoRetrieveProc));
				retrievethread.Priority=ThreadPriority.Highest;
				retrievethread.Start();
				mnuStop.Enabled = true;
				this.Invoke(new EventHandler(this.InvokerRefresh));
				refreshTimer.Enabled = true;
			}
		}

		private void mnuStop_Click(object sender, System.EventArgs e)
		{
			_retrieving = false;
			mnuStop.Enabled = false;
			// A user stop is reported to callers through HasError in the same way as a failed
			// channel.
			HasError = true;
			if (_currentStatusItem != null)
			{
				_currentStatusItem.Message = "Stopping...";
			}
		}

		private void refreshTimer_Tick(object sender, System.EventArgs e)
		{
			this.Invoke(new EventHandler(this.InvokerRefresh));
		}

		private void InvokerUpdateUi(object sender, System.EventArgs e)
		{
			refreshTimer.Enabled = false;
			statusView.Refresh();
			ApplicationEx.DoEvents();
			mnuStop.Enabled = false;
			mnuDone.Enabled = true;

			if (_autoClose)
			{
				Close();
			}
		}

		private void InvokerRefresh(object sender, EventArgs e)
		{
			statusView.Invalidate();
		}

		private void InvokerEnsureVisible(object sender, EventArgs e)
		{
			statusView.SelectedIndex = _currentIndex;
			statusView.EnsureVisible(_currentIndex);
		}

		private void InvokeDoPreFetch(object sender, EventArgs e)
		{
			// With no HTML to load, no DocumentCompleted event will fire, so the worker is
			// released here instead.
			if (OldFeeds.PreFetchedHtml == "") 
			{
				_nextChannelEvent.Set();
				return;
			}
			
			string content = "Pre-Fetching images...";
			_currentStatusItem.Message = content;
			
			_browser.Clear();
			_browser.DocumentText = OldFeeds.PreFetchedHtml;
			// Cleared after handing the text to the browser, so the next channel starts from an
			// empty value.
			OldFeeds.PreFetchedHtml = "";
		}
	}
}
