/*
 * Lists podcast shows in a DownloadListView and turns menu commands into calls on the shared
 * ShowManager. Each popup first disables its items, then enables them only for what ShowManager
 * says the selected show, or any show, allows. The click handlers therefore act on a selection the
 * popup already checked. A timer repaints the view every three seconds while the form is open, and
 * Done stops it before closing.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using System.Threading;
using System.Resources;
using System.Collections.Generic;

using OpenNETCF.Windows.Forms;
using MilaRa.Windows.Forms;

namespace SmartRss.PodCast
{
	public class DownloadList : System.Windows.Forms.Form
	{
		private ShowManager _showManager = null;
        private DownloadListView _downloadListView = null;
		/// <summary>
		/// True when the form was opened with index -2; only then does deleting a show also drop
		/// its row from the view.
		/// </summary>
		private bool _downloadListOnly = false;
		protected SmartRssConfig _config= null;
		private System.Windows.Forms.MainMenu mainMenu1;
		private System.Windows.Forms.MenuItem mnuMenu;
		private System.Windows.Forms.MenuItem mnuStart;
		private System.Windows.Forms.MenuItem mnuStartAll;
		private System.Windows.Forms.MenuItem mnuStartSelected;
		private System.Windows.Forms.MenuItem mnuStop;
		private System.Windows.Forms.MenuItem mnuStopAll;
		private System.Windows.Forms.MenuItem mnuStopSelected;
		private System.Windows.Forms.Timer timer1;
		private System.Windows.Forms.MenuItem mnuPlay;
		private System.Windows.Forms.MenuItem mnuDownload;
		private System.Windows.Forms.MenuItem mnuDeletePodcastFile;
		private System.Windows.Forms.MenuItem mnuDone;
        private ResourceManager _resManager;
        private string currentLang;


        /// <summary>
        /// pFeeds, pIndex and pCatName go straight to AddShows, which decides the shows listed. The
        /// view fills the client area and takes the form's font. The timer starts last, after the
        /// view is filled and the form translated.
        /// </summary>
        public DownloadList(SmartRssConfig pConfig,
            ShowManager showManager,
            ChannelLinkCollection pFeeds, int pIndex, string pCatName,
            ResourceManager pResManager)
		{
			InitializeComponent();
            _showManager = showManager;

            _config = pConfig;
            _resManager = pResManager;

            _downloadListView = new DownloadListView(pConfig);

			_downloadListView.Parent = this;
			_downloadListView.Bounds = this.ClientRectangle;
            _downloadListView.Font = this.Font;

			_downloadListView.AddShows(pFeeds,  pIndex, 
				showManager, pCatName);
			
			if (pIndex == -2)
			{
				_downloadListOnly = true;	
			}
            if (pConfig.Lang == "")
            {
                currentLang = "en";
            }
            else
            {
                currentLang = pConfig.Lang;
            }
            Helper.TranslateForm(this, _resManager, currentLang);
			timer1.Enabled = true;
        }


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
			this.mainMenu1 = new System.Windows.Forms.MainMenu();
			this.mnuDone = new System.Windows.Forms.MenuItem();
			this.mnuMenu = new System.Windows.Forms.MenuItem();
			this.mnuPlay = new System.Windows.Forms.MenuItem();
			this.mnuDownload = new System.Windows.Forms.MenuItem();
			this.mnuDeletePodcastFile = new System.Windows.Forms.MenuItem();
			this.mnuStart = new System.Windows.Forms.MenuItem();
			this.mnuStartSelected = new System.Windows.Forms.MenuItem();
			this.mnuStartAll = new System.Windows.Forms.MenuItem();
			this.mnuStop = new System.Windows.Forms.MenuItem();
			this.mnuStopSelected = new System.Windows.Forms.MenuItem();
			this.mnuStopAll = new System.Windows.Forms.MenuItem();
			this.timer1 = new System.Windows.Forms.Timer();
			// 
			// mainMenu1
			// 
			this.mainMenu1.MenuItems.Add(this.mnuDone);
			this.mainMenu1.MenuItems.Add(this.mnuMenu);
			// 
			// mnuDone
			// 
			this.mnuDone.Text = "Done";
			this.mnuDone.Click += new System.EventHandler(this.mnuDone_Click);
			// 
			// mnuMenu
			// 
			this.mnuMenu.MenuItems.Add(this.mnuPlay);
			this.mnuMenu.MenuItems.Add(this.mnuDownload);
			this.mnuMenu.MenuItems.Add(this.mnuDeletePodcastFile);
			this.mnuMenu.MenuItems.Add(this.mnuStart);
			this.mnuMenu.MenuItems.Add(this.mnuStop);
			this.mnuMenu.Text = "Menu";
			this.mnuMenu.Popup += new System.EventHandler(this.mnuMenu_Popup);
			// 
			// mnuPlay
			// 
			this.mnuPlay.Text = "Play";
			this.mnuPlay.Click += new System.EventHandler(this.mnuPlay_Click);
			// 
			// mnuDownload
			// 
			this.mnuDownload.Text = "Download";
			this.mnuDownload.Click += new System.EventHandler(this.mnuDownload_Click);
			// 
			// mnuDeletePodcastFile
			// 
			this.mnuDeletePodcastFile.Text = "Delete  job and file";
			this.mnuDeletePodcastFile.Click += new System.EventHandler(this.mnuDeletePodcastFile_Click);
			// 
			// mnuStart
			// 
			this.mnuStart.MenuItems.Add(this.mnuStartSelected);
			this.mnuStart.MenuItems.Add(this.mnuStartAll);
			this.mnuStart.Text = "Start";
			this.mnuStart.Popup += new System.EventHandler(this.mnuStart_Popup);
			// 
			// mnuStartSelected
			// 
			this.mnuStartSelected.Text = "Selected job";
			this.mnuStartSelected.Click += new System.EventHandler(this.mnuStartSelected_Click);
			// 
			// mnuStartAll
			// 
			this.mnuStartAll.Text = "All jobs";
			this.mnuStartAll.Click += new System.EventHandler(this.mnuStartAll_Click);
			// 
			// mnuStop
			// 
			this.mnuStop.MenuItems.Add(this.mnuStopSelected);
			this.mnuStop.MenuItems.Add(this.mnuStopAll);
			this.mnuStop.Text = "Stop";
			this.mnuStop.Popup += new System.EventHandler(this.mnuStop_Popup);
			// 
			// mnuStopSelected
			// 
			this.mnuStopSelected.Text = "Selected job";
			this.mnuStopSelected.Click += new System.EventHandler(this.mnuStopSelected_Click);
			// 
			// mnuStopAll
			// 
			this.mnuStopAll.Text = "All jobs";
			this.mnuStopAll.Click += new System.EventHandler(this.mnuStopAll_Click);
			// 
			// timer1
			// 
			this.timer1.Interval = 3000;
			this.timer1.Tick += new System.EventHandler(this.timer1_Tick);
			// 
			// DownloadList
			// 
			this.Font = new System.Drawing.Font("Nina", 11F, System.Drawing.FontStyle.Regular);
			this.Menu = this.mainMenu1;
			this.Text = "Download List";
		}
		#endregion

		private void mnuDone_Click(object sender, System.EventArgs e)
		{
			// Stopping the timer first keeps the periodic repaint from running while the form
			// closes. DoEvents lets pending messages run before Close.
			timer1.Enabled = false;
            ApplicationEx.DoEvents();
			this.Close();
		}

		/// <summary>
		/// In list-only mode the row is removed by the show's URL. Otherwise it stays listed, and
		/// the timer keeps repainting it.
		/// </summary>
		private void mnuDeletePodcastFile_Click(object sender, System.EventArgs e)
		{
			int index = _downloadListView.SelectedIndex;
			if (index >= 0)
			{
				PodcastShow show = (PodcastShow)_downloadListView.Items[index].Tag;
				_showManager.DeletePodcastAndFile(show, true);
				if (_downloadListOnly == true)
				{
					_downloadListView.RemoveShowByUrl(show.Url);
				}
				ApplicationEx.DoEvents();
			}
		}

		/// <summary>
		/// Stops every listed show that ShowManager reports as stoppable and skips the rest. Shows
		/// not in this view are not touched.
		/// </summary>
		private void mnuStopAll_Click(object sender, System.EventArgs e)
		{
			for (int i = 0; i < _downloadListView.Items.Count; i++)
			{
				PodcastShow thisShow = (PodcastShow)_downloadListView.Items[i].Tag;
				if (_showManager.CanShowBeStopped(thisShow) == true)
				{
					_showManager.StopShow(thisShow);
				}
			}
			ApplicationEx.DoEvents();
		}

		/// <summary>
		/// Reads the selected row without a range check. mnuStop_Popup enables this item only when
		/// a row is selected and stoppable.
		/// </summary>
		private void mnuStopSelected_Click(object sender, System.EventArgs e)
		{
			int index = _downloadListView.SelectedIndex;
			PodcastShow show = (PodcastShow)_downloadListView.Items[index].Tag;
			_showManager.StopShow(show);
			ApplicationEx.DoEvents();
		}

		/// <summary>
		/// "All jobs" follows ShowManager's check over all shows, not just the ones listed here,
		/// while "Selected job" follows the selected row.
		/// </summary>
		private void mnuStop_Popup(object sender, System.EventArgs e)
		{
			mnuStopSelected.Enabled = false;
			mnuStopAll.Enabled = false;
			if (_showManager.CanAnyShowBeStopped() == true)
			{
				mnuStopAll.Enabled = true;
			}
			int index = _downloadListView.SelectedIndex;
			if (index >= 0)
			{
				PodcastShow show = (PodcastShow)_downloadListView.Items[index].Tag;
				if (_showManager.CanShowBeStopped(show) == true)
				{
					mnuStopSelected.Enabled = true;
				}
			}
		}

        /// <summary>
        /// Starts every listed show whose job ShowManager says can start; the others are skipped.
        /// </summary>
        private void mnuStartAll_Click(object sender, System.EventArgs e)
		{
			for (int i = 0; i < _downloadListView.Items.Count; i++)
			{
				PodcastShow thisShow = (PodcastShow)_downloadListView.Items[i].Tag;
				if (_showManager.CanDownloadJobBeStarted(thisShow) == true)
				{
					_showManager.StartDownloadShow(thisShow);
				}
			}
			ApplicationEx.DoEvents();
		}

		/// <summary>
		/// As with Stop, this relies on mnuStart_Popup enabling the item only for a startable
		/// selected row.
		/// </summary>
		private void mnuStartSelected_Click(object sender, System.EventArgs e)
		{
			int index = _downloadListView.SelectedIndex;
			PodcastShow show = (PodcastShow)_downloadListView.Items[index].Tag;
			_showManager.StartDownloadShow(show);
				ApplicationEx.DoEvents();
		}

		/// <summary>
		/// Same pattern as mnuStop_Popup, using the download-start checks.
		/// </summary>
		private void mnuStart_Popup(object sender, System.EventArgs e)
		{
			mnuStartSelected.Enabled = false;
			mnuStartAll.Enabled = false;
			if (_showManager.CanAnyDownloadJobBeStarted() == true)
			{
				mnuStartAll.Enabled = true;
			}
			int index = _downloadListView.SelectedIndex;
			if (index >= 0)
			{
				PodcastShow show = (PodcastShow)_downloadListView.Items[index].Tag;
				if (_showManager.CanDownloadJobBeStarted(show) == true)
				{
					mnuStartSelected.Enabled = true;
				}
			}
		}

        private void timer1_Tick(object sender, System.EventArgs e)
        {
            _downloadListView.Refresh();
        }

		/// <summary>
		/// PlayShow is called on the ShowManager type rather than the instance. The menu item is
		/// enabled only when CanShowBePlayed passes for the selection.
		/// </summary>
		private void mnuPlay_Click(object sender, System.EventArgs e)
		{
		    int index = _downloadListView.SelectedIndex;
			if (index >= 0)
			{
				PodcastShow show = (PodcastShow )_downloadListView.Items[index].Tag;
				ShowManager.PlayShow(show);
			}

		}

		/// <summary>
		/// Each of the three items is judged independently for the selected show; with no selection
		/// all three stay disabled.
		/// </summary>
		private void mnuMenu_Popup(object sender, System.EventArgs e)
		{
			mnuPlay.Enabled = false;
			mnuDownload.Enabled = false;
			mnuDeletePodcastFile.Enabled = false;
			int index = _downloadListView.SelectedIndex;
			if (index >= 0)
			{
				PodcastShow show = (PodcastShow)_downloadListView.Items[index].Tag;
				if (_showManager.CanShowBePlayed(show) == true)
				{
					mnuPlay.Enabled = true;
				}
				if (_showManager.CanShowBeDownloaded (show) == true)
				{
					mnuDownload.Enabled = true;
				}
				if (_showManager.CanShowBeDeleted(show) == true)
				{
					mnuDeletePodcastFile.Enabled = true;
				}
			}
		}

		/// <summary>
		/// Hands the selected show to AddShowToDownloadList, then lets pending messages run.
		/// </summary>
		private void mnuDownload_Click(object sender, System.EventArgs e)
		{
			int index = _downloadListView.SelectedIndex;
			if (index >= 0)
			{
				PodcastShow show = (PodcastShow)_downloadListView.Items[index].Tag;
				_showManager.AddShowToDownloadList(show);
			    ApplicationEx.DoEvents();
			}
		}
	}
}
