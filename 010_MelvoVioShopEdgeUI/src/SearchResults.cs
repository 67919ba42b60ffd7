using System;
using System.Threading;
using System.Windows.Forms;
using System.Collections;
using Microsoft.WindowsCE.Forms;
using MelvoVio.ShopEdge.OM;

namespace MelvoVio.ShopEdge.UI
{
	/// <summary>
	/// Summary description for SearchResult.
	/// </summary>
	public class SearchResults : System.Windows.Forms.Form, IMessageFilter
	{
        private System.Windows.Forms.MainMenu mainMenu;
        private System.Windows.Forms.ListView listViewSearchResults;
        private System.Windows.Forms.MenuItem menuItemLeft;
        private System.Windows.Forms.MenuItem menuItemRight;
        private System.Windows.Forms.MenuItem menuItemGotoPage;
        private System.Windows.Forms.MenuItem menuItemSortBy;
        private System.Windows.Forms.MenuItem menuItemCart;
		private System.Windows.Forms.ColumnHeader columnHeaderSearchResults;
		private System.Windows.Forms.MenuItem menuItemSeperator;
		private System.Windows.Forms.Label labelResultInfo;
        private System.Windows.Forms.Label labelPriceValue;
        private System.Windows.Forms.Panel panelForm;
        private System.Windows.Forms.Panel panelTop;
        private System.Windows.Forms.Panel panelRuler;
        private System.Windows.Forms.Label labelPrice;
        private System.Windows.Forms.MenuItem menuItemNewSearch;
        private System.Windows.Forms.Panel panelBottom;
		private ProgressBarPanel progressBarPanel;
		private MenuItem menuItemExit;
		private string lastSortOption = string.Empty;
		private string isAborted = string.Empty;
		private SearchResult searchResult;
		private Query query;
		private WhereFrom backPage = WhereFrom.None;
		private string statusMessage = string.Empty;
		private bool backButtonPressed = false;
		//we get this from WM_HOTKEY yet it returns 0, so for now capturing the 
		//window handle from WM_HOTKEY at WM_CREATE itself
		private IntPtr windowHandle = IntPtr.Zero;

        /// <summary>
        /// property Query
        /// </summary>
        public Query Query
        {
            set { query = value; }
        }

        /// <summary>
        /// property BackPage
        /// </summary>
        public WhereFrom BackPage
        {
            set { backPage = value; }
        }

		/// <summary>
		/// Construct - 
		/// </summary>
		/// <param name="backPage"></param>
		public SearchResults(WhereFrom backPage):this(backPage,Products.GetQuery())
		{
		}

		/// <summary>
		/// Construct - 
		/// </summary>
		/// <param name="backPage"></param>
		/// <param name="query"></param>
		public SearchResults(WhereFrom backPage, Query query)
		{

            this.backPage = backPage;
            this.query = query;

			//Create a Progress Bar Panel to display the progress of the current operation
			//to the user
			progressBarPanel = new ProgressBarPanel(100,10000);
			// Covers the full 176 x 220 form area so that the progress panel hides the list while
			// loading.
			progressBarPanel.Bounds = new System.Drawing.Rectangle (0,0,176,220);
			progressBarPanel.Parent = this;
			progressBarPanel.Title = "Getting data from Amazon...";
			progressBarPanel.Visible = true;

			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();
			this.listViewSearchResults.Font = new System.Drawing.Font("Nina", 9.25F, System.Drawing.FontStyle.Regular);
			this.listViewSearchResults.Activation = ItemActivation.TwoClick;

			//
			// Required for catching the right back key strokes
			//
			ApplicationEx.AddMessageHandler(this);
		}

		/// <summary>
		/// Implments IMessageFilter 
		/// </summary>
		/// <param name="m"></param>
		/// <returns></returns>
		public bool PreFilterMessage( ref Microsoft.WindowsCE.Forms.Message m )
		{
			switch( m.Msg )
			{
				case  (int)WindowMessage.WM_CLOSE:	
				{
					// Closing the window stops any load still in flight.
					if (this.menuItemLeft.Text.Equals("Cancel"))
						AbortDataLoad();
					break;
				}
				case (int)WindowMessage.WM_HOTKEY:
				{
					// Acts only on back-key hotkey messages (VK_TBACK) that target this form's
					// handle. The handle was captured at load time.
					if ((int)m.WParam == (int)HotKey.VK_TBACK && windowHandle.Equals(m.HWnd))
					{
						// One press raises two WM_HOTKEY messages, so the first only arms the flag
						// and the second does the work.
						if (backButtonPressed)
						{
							//we get 2 WM_HOTKEY messages for one back button press. Hence
							//checking on the back button events to be genuine
							backButtonPressed= false;

							// The back key cancels only while a load is running. Returning true
							// consumes the message so it goes no further; otherwise it passes on.
							if (this.menuItemLeft.Text.Equals("Cancel"))
							{
								AbortDataLoad();
								return true;
							}
						}
						else
							backButtonPressed = true;
					}
					break;
				}
				case (int)WindowMessage.WM_HIBERNATE:
				{
					break;
				}
			}
			return false;
		}
	
		/// <summary>
		/// This method builds the Page
		/// </summary>
		public void BuildPage()
		{
			try
			{
				//Display Progress Bar
				ShowProgressBar();
				query.WhereAt = "SearchResults";
				// The web query runs off the UI thread. Every UI update that follows must go back
				// through Invoke.
				Thread thread = new Thread(new ThreadStart(LoadData));
				thread.Start();
			}
			catch (Exception)
			{
				statusMessage = Config.OperationErrorMessage;
				// The start failed, so the progress bar shown just before is torn down and the
				// error message is displayed.
				Invoke(new EventHandler(AbortDataLoad));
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
			this.mainMenu = new System.Windows.Forms.MainMenu();
			this.menuItemLeft = new System.Windows.Forms.MenuItem();
			this.menuItemRight = new System.Windows.Forms.MenuItem();
			this.menuItemGotoPage = new System.Windows.Forms.MenuItem();
			this.menuItemSortBy = new System.Windows.Forms.MenuItem();
			this.menuItemSeperator = new System.Windows.Forms.MenuItem();
			this.menuItemCart = new System.Windows.Forms.MenuItem();
            this.menuItemNewSearch = new System.Windows.Forms.MenuItem();
			this.menuItemExit = new System.Windows.Forms.MenuItem();
			this.listViewSearchResults = new System.Windows.Forms.ListView();
			this.columnHeaderSearchResults = new System.Windows.Forms.ColumnHeader();
			this.labelResultInfo = new System.Windows.Forms.Label();
			this.labelPriceValue = new System.Windows.Forms.Label();
            this.panelForm = new System.Windows.Forms.Panel();
			this.panelRuler = new System.Windows.Forms.Panel();
            this.panelTop = new System.Windows.Forms.Panel();
            this.panelBottom = new System.Windows.Forms.Panel();
            this.labelPrice = new System.Windows.Forms.Label();
			// 
			// mainMenu
			// 
			this.mainMenu.MenuItems.Add(this.menuItemLeft);
			this.mainMenu.MenuItems.Add(this.menuItemRight);
			// 
			// menuItemLeft
			// 
            this.menuItemLeft.Text = "Get Details";
            this.menuItemLeft.Click += new System.EventHandler(this.MenuItemLeft_Click);
			// 
			// menuItemRight
			// 
			this.menuItemRight.MenuItems.Add(this.menuItemGotoPage);
			this.menuItemRight.MenuItems.Add(this.menuItemSortBy);
			this.menuItemRight.MenuItems.Add(this.menuItemSeperator);
			this.menuItemRight.MenuItems.Add(this.menuItemCart);
			this.menuItemRight.MenuItems.Add(this.menuItemNewSearch);
			this.menuItemRight.MenuItems.Add(this.menuItemExit);
			this.menuItemRight.Text = "Menu";
			// 
			// menuItemGotoPage
			// 
            this.menuItemGotoPage.Text = "Goto Page";
            this.menuItemGotoPage.Click += new System.EventHandler(this.GotoPageSubMenuItem_OnClick);
			// 
			// menuItemSortBy
			// 
            this.menuItemSortBy.Text = "Sort By";
            this.menuItemSortBy.Click += new System.EventHandler(this.MenuItemSortBy_Click);
			// 
			// menuItemSeperator
			// 
			this.menuItemSeperator.Text = "-";
			// 
			// menuItemCart
			// 
            this.menuItemCart.Text = "Cart";
            this.menuItemCart.Click += new System.EventHandler(this.MenuItemCart_Click);
			// 
			// menuItemNewSearch
			// 
            this.menuItemNewSearch.Text = "New Search";
            this.menuItemNewSearch.Click += new System.EventHandler(this.MenuItemNewSearch_Click);
            // 
            // menuItemExit
            // 
            this.menuItemExit.Text = "Exit";
            this.menuItemExit.Click += new System.EventHandler(this.MenuItemExit_Click);
            // 
            // listViewSearchResults
            // 
			this.listViewSearchResults.Columns.Add(this.columnHeaderSearchResults);
			this.listViewSearchResults.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None;
            this.listViewSearchResults.Location = new System.Drawing.Point(6, 32);
			this.listViewSearchResults.Size = new System.Drawing.Size(164, 123);
			this.listViewSearchResults.View = System.Windows.Forms.View.Details;
			this.listViewSearchResults.KeyDown += new System.Windows.Forms.KeyEventHandler(this.EventHandler_KeyDown);
            this.listViewSearchResults.ItemActivate += new System.EventHandler(this.ListViewSearchResults_ItemActivate);
            this.listViewSearchResults.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.EventHandler_KeyPress);
            this.listViewSearchResults.SelectedIndexChanged += new System.EventHandler(this.ListViewSearchResults_SelectedIndexChanged);
			// 
			// columnHeaderSearchResults
			// 
			this.columnHeaderSearchResults.Text = "SearchResults";
			this.columnHeaderSearchResults.Width = 800;
			// 
			// labelResultInfo
			// 
            this.labelResultInfo.Font = new System.Drawing.Font("Nina", 9F, System.Drawing.FontStyle.Bold);
            this.labelResultInfo.Location = new System.Drawing.Point(6, 4);
            this.labelResultInfo.Size = new System.Drawing.Size(164, 15);
			// 
			// labelPriceValue
			// 
			this.labelPriceValue.Font = new System.Drawing.Font("Nina", 9F, System.Drawing.FontStyle.Bold);
			this.labelPriceValue.ForeColor = System.Drawing.Color.Red;
			this.labelPriceValue.Location = new System.Drawing.Point(36, 0);
			this.labelPriceValue.Size = new System.Drawing.Size(128, 15);
			// 
			// panelForm
			// 
			this.panelForm.BackColor = System.Drawing.Color.FromArgb(((System.Byte)(254)), ((System.Byte)(246)), ((System.Byte)(216)));
			this.panelForm.Controls.Add(this.panelRuler);
			this.panelForm.Controls.Add(this.panelTop);
			this.panelForm.Controls.Add(this.listViewSearchResults);
            this.panelForm.Controls.Add(this.panelBottom);
			this.panelForm.Size = new System.Drawing.Size(176, 220);
			// 
			// panelRuler
			// 
			this.panelRuler.BackColor = System.Drawing.Color.Black;
			this.panelRuler.Location = new System.Drawing.Point(0, 22);
			this.panelRuler.Size = new System.Drawing.Size(176, 1);
			// 
			// panelTop
			// 
			this.panelTop.BackColor = System.Drawing.Color.FromArgb(((System.Byte)(255)), ((System.Byte)(204)), ((System.Byte)(0)));
			this.panelTop.Controls.Add(this.labelResultInfo);
            this.panelTop.Size = new System.Drawing.Size(176, 22);
			// 
            // panelBottom
			// 
            this.panelBottom.BackColor = System.Drawing.Color.FromArgb(((System.Byte)(254)), ((System.Byte)(246)), ((System.Byte)(216)));
            this.panelBottom.Controls.Add(this.labelPrice);
            this.panelBottom.Controls.Add(this.labelPriceValue);
            this.panelBottom.Location = new System.Drawing.Point(8, 161);
            this.panelBottom.Size = new System.Drawing.Size(164, 15);
			// 
            // labelPrice
			// 
            this.labelPrice.Font = new System.Drawing.Font("Nina", 9F, System.Drawing.FontStyle.Bold);
            this.labelPrice.ForeColor = System.Drawing.Color.FromArgb(((System.Byte)(153)), ((System.Byte)(0)), ((System.Byte)(0)));
            this.labelPrice.Size = new System.Drawing.Size(34, 15);
            this.labelPrice.Text = "Price:";
            this.labelPrice.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
			// 
			// SearchResults
			// 
			this.BackColor = System.Drawing.Color.FromArgb(((System.Byte)(254)), ((System.Byte)(246)), ((System.Byte)(216)));
			this.ClientSize = new System.Drawing.Size(176, 180);
			this.Controls.Add(this.panelForm);
			this.Menu = this.mainMenu;
			this.Text = "ShopEdge";
			this.GotFocus += new System.EventHandler(this.SearchResults_GotFocus);
			this.KeyDown += new System.Windows.Forms.KeyEventHandler(this.EventHandler_KeyDown);
			this.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.EventHandler_KeyPress);
			this.Load += new System.EventHandler(this.SearchResults_Load);
		}
		#endregion

		/// <summary>
		/// This event method builds the Search Result ListView
		/// </summary>
		/// <param name="sender">Sender of the Event</param>
		/// <param name="e">Event Arguments</param>
		private void BuildSearchResultListView(object sender, System.EventArgs e)
		{
			if(this.listViewSearchResults != null)
			{
				this.listViewSearchResults.Items.Clear();
			}

			//Add the current page items to list view
			foreach(ResultItem item in searchResult.ResultItems)
			{

				// Rows are added in the same order as ResultItems, so a list index is also an
				// index into ResultItems for price and details.
				this.listViewSearchResults.Items.Add(new ListViewItem(item.Title.Trim()));
			}

			//Update the search results label with page information
			this.labelResultInfo.Text = "Results - pg " + searchResult.CurrentPage + " of " + searchResult.TotalPages; 

			//Selecting the first item in the listview
			this.listViewSearchResults.Items[0].Selected = true;
			this.listViewSearchResults.Items[0].Focused = true;

            // If there is one item found, then take users to Item Details display
            if (searchResult.TotalResults ==  1)
            {
                GotoItemDetailsPage(searchResult.ResultItems[0].AmazonProductId, searchResult.ResultItems[0].ProductGroup);
            }

			//Removing the progress bar message
			HideProgressBar();
			
		}
		/// <summary>
		/// This method builds the sub menu items of goto page
		/// </summary>
		private void BuildGotoPageMenu()
		{
			//Remove any previously added menu item
			if(this.menuItemGotoPage.MenuItems.Count >= 1)
				this.menuItemGotoPage.MenuItems.Clear();

			System.Collections.ArrayList menuList = new ArrayList();
			// First page of the block of page numbers shown in the Goto Page menu, with blocks of
			// Config.PageMenuSize pages starting at 1. For example, with a size of 5 and current
			// page 7: 7 - (6 % 5) = 6, so the menu lists pages 6 to 10.
			int start = (searchResult.CurrentPage) - ((searchResult.CurrentPage -1) % Config.PageMenuSize);

			// Build the menu for specified size and if the total pages are greater than the page we are
			// at currently
			for (int i = start; ((i < (start + Config.PageMenuSize)) && (i <= searchResult.TotalPages)); i+=1)
			{
				menuList.Add("Pg " + i);
			}
			// "Next" appears only when at least one page lies past this block. With start 6, size
			// 5 and 11 pages in total, 11 <= 11 adds "Next" for page 11.
			if(((Config.PageMenuSize + start) <= searchResult.TotalPages))
			{
				menuList.Add("Next");
			}
			// "Previous" appears only outside the first block. Pages 1 to PageMenuSize have
			// nothing before them.
			if(searchResult.CurrentPage > Config.PageMenuSize)
			{
				menuList.Add("Previous");
			}
			MenuBuilder.BuildMenu(this.menuItemGotoPage, new SubMenuEventHandler(this.GotoPageSubMenuItem_OnClick), menuList);
			// Ticks the current page inside its block. For page 7 with size 5, (7 - 1) % 5 = 1
			// picks "Pg 7". This relies on the page entries being added first and in order, ahead
			// of "Next" and "Previous".
			this.menuItemGotoPage.MenuItems[((query.CurrentPage -1) % Config.PageMenuSize)].Checked = true;
			if(searchResult.TotalPages == 1)
				this.menuItemGotoPage.Enabled = false;
			else
				this.menuItemGotoPage.Enabled = true ;
		}
		/// <summary>
		/// This method builds the submenu items of sort by
		/// </summary>
		private void BuildSortMenu()
		{
			// The sort menu is rebuilt only on first use or when arriving from another screen,
			// since the product type and its sort fields may have changed there.
			if(this.menuItemSortBy.MenuItems.Count == 0
				|| WindowManager.Windows.WhereFrom != WhereFrom.None)
			{
				this.menuItemSortBy.MenuItems.Clear();
				SortFieldList fieldList = Products.GetSortFieldList(Products.CurrentProductTypeName);
				MenuBuilder.BuildMenu(this.menuItemSortBy, new SubMenuEventHandler(this.MenuItemSortBy_Click), fieldList);

				// Sorting is pointless with a single result or no sort fields, and it is turned
				// off for similar-item searches.
				if(searchResult.TotalResults == 1 || this.menuItemSortBy.MenuItems.Count == 0
					|| query.SearchSimilarItems)
					this.menuItemSortBy.Enabled = false;
				else
					this.menuItemSortBy.Enabled = true;
			}
		}

		/// <summary>
		/// This method updates the Search Result item information when 
		/// user browses items using UP/Down arrow keys
		/// </summary>
		private void UpdateSearchResultItemInfo()
		{
			// Uses the first selected row. The caller makes sure at least one row is selected.
			this.labelPriceValue.Text = searchResult.ResultItems[this.listViewSearchResults.SelectedIndices[0]].Price; 
		}

		/// <summary>
		/// Builds the sort by and goto page menus on the UI thread
		/// </summary>
		private void BuildMenus(object sender, System.EventArgs e)
		{
			BuildSortMenu();
			BuildGotoPageMenu();
		}

		/// <summary>
		/// This method is used to load data from Amazon Web Services
		/// </summary>
		private void LoadData()
		{

			try
			{
				// Marks the new load as live before the callbacks are wired, so an earlier abort
				// does not suppress it.
				lock(isAborted)
				{
					isAborted = "false";
				}
				// Handlers are added on every load. BuildUI and the exception handlers detach
				// DataAvailable again, so one result does not build the page several times.
				query.DataAvailable += new Query.DataAvailableEventHandler (this.BuildUI);  
                query.OnWebException -= new Query.WebExceptionEventHandler(this.SearchResults_OnWebException);
                query.OnWebException += new Query.WebExceptionEventHandler(this.SearchResults_OnWebException);
                query.OnException -= new Query.ExceptionEventHandler(this.SearchResults_OnException);
                query.OnException += new Query.ExceptionEventHandler(this.SearchResults_OnException);
				query.ExecuteQuery();
					
			}
			catch (System.Net.WebException)
			{
				statusMessage = "Amazon system is not available through this device at this time. Please try after some time.";
				Invoke(new EventHandler(AbortDataLoad));
			}
		}
		/// <summary>
		/// This method is the call back method for Data Available event. 
		/// Builds the UI and the Widows Menu
		/// </summary>
		/// <param name="searchResult">Search result received</param>
		private void BuildUI(SearchResult searchResult)
		{
			try
			{
				//Remove the event handler if subscribed before
				query.DataAvailable -= new Query.DataAvailableEventHandler (this.BuildUI); 
				// A load cancelled by the user or failed by an exception must not fill the list
				// once its data arrives late.
				lock (isAborted)
				{
					if(isAborted.Equals("true"))
						return;
				}

				//If this page is being navigated through back button and there is
				// no data saved from previous search, then go back to Search page
				// The reason for this is because after ShopEdge is reset, basically
				// user has to provide search criteria
				if (searchResult == null)
				{
					statusMessage = "We’re sorry, but there are no items that matches your search details. It is possible you typed the search details incorrectly. You may wish to try search with another search details.";
					Invoke(new EventHandler(AbortDataLoad));
					return;
				}
					
				// Stored before the menus and list are built, because all of them read this field.
				this.searchResult = searchResult;

				//Build sort by and goto page sub menus in org UI thread context
				Invoke(new System.EventHandler(this.BuildMenus));

				//Build search result list view in org UI thread context
				Invoke(new System.EventHandler(this.BuildSearchResultListView));

				// The new sort order is in place, so there is nothing to restore later.
				lastSortOption = string.Empty;

				//Reset the navigation context
				WindowManager.Windows.WhereFrom = WhereFrom.None;
			}
			catch(Exception)
			{
				statusMessage = Config.OperationErrorMessage;
				Invoke(new EventHandler(AbortDataLoad));
			}
		}

		/// <summary>
		/// This method aborts the loading of the search result. 
		/// </summary>
		private void AbortDataLoad()
		{
			//Reset the Query state
			if(searchResult != null)
				query.CurrentPage = searchResult.CurrentPage;
			// A sort change was cancelled. The previous sort order is restored on the query and
			// its tick moved back in the menu.
			if(lastSortOption.Length != 0)
			{
				query.CurrentSort = Products.SetSortOrder(Products.CurrentProductTypeName, lastSortOption);
				foreach (MenuItem item in this.menuItemSortBy.MenuItems)
				{
					if(item.Text.Equals(lastSortOption))
						item.Checked = true;
					else
						item.Checked = false;
				}
				lastSortOption = string.Empty;
			}

			//Abort the query in a new thread
			isAborted = "true";
			// The query is aborted on its own thread so the UI thread is not blocked.
			new Thread(new ThreadStart(query.AbortQuery)).Start();

            // If within the search flow, update any last minute changes
            if (query.WhereAt == WindowManager.Windows.WhereAt)
            {
				if(statusMessage.Length != 0)
				{
					MessageBox.Show(statusMessage, Config.ApplicationName);
					statusMessage = string.Empty;
				}
				if (WindowManager.Windows.WhereFrom == WhereFrom.Search)
				{
					// With nothing loaded, this form is hidden so that the previous page shows
					// cleanly.
					if(this.listViewSearchResults.Items.Count.Equals(0))
						this.Hide();
                    // false keeps the Search page's existing criteria.
                    GotoSearchPage(false);
				}
				else if (WindowManager.Windows.WhereFrom == WhereFrom.ItemDetails)
				{
					if(this.listViewSearchResults.Items.Count.Equals(0))
						this.Hide();
                    // An empty product id just re-shows the details window without reloading it.
                    GotoItemDetailsPage(string.Empty, string.Empty);
				}
            }
			HideProgressBar();
		}
		/// <summary>
		/// This method is an overloaded version of AbortDataLoad(), which accepts(requires) 
		/// sender and EventArgs as parameters
		/// </summary>
		private void AbortDataLoad (object sender, EventArgs e)
		{
			AbortDataLoad();
		}

		/// <summary>
		/// This method enables Progress Bar display
		/// </summary>
		private void ShowProgressBar()
		{
			progressBarPanel.Visible = true;
			progressBarPanel.BringToFront();
			// The left soft key's text doubles as the "loading" state. MenuItemLeft_Click,
			// ListViewSearchResults_ItemActivate and PreFilterMessage all test for "Cancel", so
			// these strings must stay in step.
			menuItemLeft.Text = "Cancel";
			menuItemLeft.Enabled = true;
			// The menu is locked during a load so that paging or sorting cannot start a second
			// query.
			menuItemRight.Enabled = false;
			progressBarPanel.Start();

			Factoid factoid = Factoids.GetFact();
			progressBarPanel.MessageTitle = factoid.Title;
			progressBarPanel.MessageBody = factoid.Fact;
			// Lets the progress panel paint before the worker thread starts.
			ApplicationEx.DoEvents();
		}

		/// <summary>
		/// This method stops the Progress Bar display
		/// </summary>
		private void HideProgressBar(object sender, EventArgs e)
		{
			progressBarPanel.Stop();
			progressBarPanel.SendToBack();
			progressBarPanel.Visible = false;
			menuItemLeft.Text = "Get Details";
			menuItemLeft.Enabled = true;
			menuItemRight.Enabled = true;
			ApplicationEx.DoEvents();
		}

		/// <summary>
		/// This method stops the Progress Bar display
		/// </summary>
		private void HideProgressBar()
		{
			HideProgressBar(null, null);
		}

		/// <summary>
        /// This method navigates to the Search page
		/// </summary>
        private void GotoSearchPage(bool reset)
		{
			//Check if this window exists
			if(WindowManager.Windows.DoesWindowExist("Search"))
			{

                Search search = (Search)WindowManager.Windows.GetWindow("Search");
                // Do the reset to remove UI and start the new search within same search instance 
                if (reset)
                {
                    // Clears the Search page's UI so that a fresh search starts in the same
                    // instance.
                    search.Reset();
                }

				//Check if this is called on back key stroke and if so, dont set the backpage
				if (!backPage.ToString().Equals("Search"))
				{
                    search.BackPage = WhereFrom.SearchResults;
				}

				//Show the window
                WindowManager.Windows.ShowWindow("Search", WhereFrom.SearchResults);
			}
		}
		/// <summary>
        /// This method navigates to the Item Details page
		/// </summary>
        private void GotoItemDetailsPage(string amazonProductId, string productGroup)
		{
			//Check if this window exists
			if(WindowManager.Windows.DoesWindowExist("ItemDetails"))
			{
				((ItemDetails)WindowManager.Windows.GetWindow("ItemDetails")).BackPage = WhereFrom.SearchResults;
				// With a product id, the details page loads that item. With an empty id, the page
				// already shown is only brought forward.
				if(amazonProductId.Length != 0)
				{
					((ItemDetails)WindowManager.Windows.GetWindow("ItemDetails")).AmazonProductId = amazonProductId;
                    ((ItemDetails)WindowManager.Windows.GetWindow("ItemDetails")).ProductGroup = productGroup;
					//Show the window
                    WindowManager.Windows.ShowWindow("ItemDetails", WhereFrom.SearchResults);
					((ItemDetails)WindowManager.Windows.GetWindow("ItemDetails")).BuildPage();
				}
				else
					WindowManager.Windows.ShowWindow("ItemDetails", WhereFrom.SearchResults);
			}
			else
                WindowManager.Windows.NewWindow(new ItemDetails(amazonProductId, productGroup,WhereFrom.SearchResults), WhereFrom.SearchResults);

		}
        /// <summary>
        /// This method is called when Amazon Web Exception occurs
        /// </summary>
        /// <param name="webException">Amazon Web Exception</param>
        private void SearchResults_OnWebException(System.Net.WebException webException)
        {
            try
            {
                //Serialization
                lock(isAborted)
                {
                    isAborted = "true";
                }
                // Detaching here stops a late result from building the UI after the error.
                query.DataAvailable -= new Query.DataAvailableEventHandler(this.BuildUI);
                query.OnWebException -= new Query.WebExceptionEventHandler(SearchResults_OnWebException);
                statusMessage = "Amazon system is not available through this device at this time. Please try after some time.";
                Invoke(new EventHandler(AbortDataLoad));
            }
            catch (Exception) { }
        }
        /// <summary>
        /// This method is called when an application exception occurs
        /// </summary>
        /// <param name="exception">Exception</param>
        private void SearchResults_OnException(Exception exception)
        {
            try
            {
                //Serialization
                lock(isAborted)
                {
                    isAborted = "true";
                }
                query.DataAvailable -= new Query.DataAvailableEventHandler(this.BuildUI);
                query.OnException -= new Query.ExceptionEventHandler(this.SearchResults_OnException);
                statusMessage = Config.OperationErrorMessage;
                Invoke(new EventHandler(AbortDataLoad));
            }
            catch (Exception) { }
        }
        /// <summary>
        /// This event method is called when the the form loads for the first time
        /// </summary>
        /// <param name="sender">Sender of the Event</param>
        /// <param name="e">Event Arguments</param>
        private void SearchResults_Load(object sender, EventArgs e)
        {
            try
            {
                // Needed by PreFilterMessage to tell this form's hotkey messages from those of
                // other windows.
                windowHandle = APIProvider.GetControlHandle(this);
                BuildPage();
            }
            catch (Exception ex)
            {
                MessageBox.Show(Config.OperationErrorMessage, Config.ApplicationName);
            }
        }
        /// <summary>
        /// This event method is called when the user select a range of items within the List View
        /// </summary>
        /// <param name="sender">Sender of the Event</param>
        /// <param name="e">Event Arguments</param>
        private void ListViewSearchResults_SelectedIndexChanged(object sender, EventArgs e)
        {
            try
            {
                //Update the Search Information
                if (this.listViewSearchResults.SelectedIndices.Count != 0)
                {
                    UpdateSearchResultItemInfo();
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show(Config.OperationErrorMessage, Config.ApplicationName);
            }
        }
        /// <summary>
        /// This event method is called when the user selects any page in the Go to Page menu
        /// </summary>
        /// <param name="sender">Sender of the Event</param>
        /// <param name="e">Event Arguments</param>
        private void GotoPageSubMenuItem_OnClick(object sender, System.EventArgs e)
        {
            try
            {
                WindowManager.Windows.WhereFrom = WhereFrom.None;
                MenuItem item = (MenuItem)sender;
                // The ticked entry is the page already shown, so choosing it again does not
                // reload.
                if (item.Checked)
                    return;
                //Compute the page number to show
                string val = item.Text;
                int pageNum = searchResult.CurrentPage;
                switch (val)
                {
                    case "Next":
                        {
                            // Jumps to the first page of the next block. For current page 7 with
                            // size 5: 7 - 1 + 5 = 11.
                            pageNum = query.CurrentPage - ((query.CurrentPage - 1) % Config.PageMenuSize) + Config.PageMenuSize;
                            break;
                        }
                    case "Previous":
                        {
                            // Jumps to the last page of the previous block. For current page 7
                            // with size 5: 7 - 1 - 1 = 5.
                            pageNum = query.CurrentPage - ((query.CurrentPage - 1) % Config.PageMenuSize) - 1;
                            break;
                        }
                    default:
                        {
                            // Page entries read "Pg N", so skipping the three-character prefix
                            // leaves the number.
                            pageNum = Convert.ToInt32(val.Substring(3));
                            break;
                        }
                }

                //Reset the page number
                query.CurrentPage = pageNum;
                BuildPage();
            }
            catch (Exception e1)
            {
                MessageBox.Show(Config.OperationErrorMessage, Config.ApplicationName);
            }
        }
		/// <summary>
		/// This event method is called when user selects exit Menu Item
		/// </summary>
		/// <param name="sender">Sender of the Event</param>
		/// <param name="e">Event Arguments</param>
		private void MenuItemExit_Click(object sender, System.EventArgs e)
		{
			try
			{
				ApplicationEx.DoEvents();
				// Preferences, including the chosen sort field, are saved before the application
				// exits.
				Initializer.SavePreferencesToFile();
				ApplicationEx.Exit();
			}
			catch (Exception)
			{}
		}
        /// <summary>
        /// This method is called when the user selects menu item left
        /// </summary>
        /// <param name="sender">Sender of the Event</param>
        /// <param name="e">Event Arguments</param>
        private void MenuItemLeft_Click(object sender, System.EventArgs e)
        {
            try
            {
                if (this.menuItemLeft.Text.Equals("Cancel"))
                {
                    //Abort the Data Download
                    AbortDataLoad();
                }
                else
                {
                    // Guards against an empty result page, where no row can be selected.
                    if (this.searchResult.ResultItems.Count != 0)
                    {
                        GotoItemDetailsPage(searchResult.ResultItems[this.listViewSearchResults.SelectedIndices[0]].AmazonProductId, searchResult.ResultItems[this.listViewSearchResults.SelectedIndices[0]].ProductGroup);
                    }
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show(Config.OperationErrorMessage, Config.ApplicationName);
            }
        }
        /// <summary>
        /// This method is called when the user selects new search menu item
        /// </summary>
        /// <param name="sender">Sender of the Event</param>
        /// <param name="e">Event Arguments</param>
        private void MenuItemNewSearch_Click(object sender, System.EventArgs e)
        {
            try
            {
                GotoSearchPage(true);
            }
            catch (Exception ex)
            {
                MessageBox.Show(Config.OperationErrorMessage, Config.ApplicationName);
            }
        }
        /// <summary>
        /// This method is called when the user selects menu item cart
        /// </summary>
        /// <param name="sender">Sender of the Event</param>
        /// <param name="e">Event Arguments</param>
        private void MenuItemCart_Click(object sender, System.EventArgs e)
        {
            try
            {
                if (WindowManager.Windows.DoesWindowExist("ShoppingCart"))
                {
                    ((ShoppingCart)WindowManager.Windows.GetWindow("ShoppingCart")).BackPage = WhereFrom.SearchResults;
                    WindowManager.Windows.ShowWindow("ShoppingCart", WhereFrom.SearchResults);
                    ((ShoppingCart)WindowManager.Windows.GetWindow("ShoppingCart")).BuildPage();
                }
                else
                    WindowManager.Windows.NewWindow(new ShoppingCart(WhereFrom.SearchResults), WhereFrom.SearchResults);
            }
            catch (Exception ex)
            {
                MessageBox.Show(Config.OperationErrorMessage, Config.ApplicationName);
            }
        }
        /// <summary>
        /// This method is called when the user selects a sub menu item in the menu item Sort By
        /// </summary>
        /// <param name="sender">Sender of the Event</param>
        /// <param name="e">Event Arguments</param>
        private void MenuItemSortBy_Click(object sender, System.EventArgs e)
        {
            try
            {
                WindowManager.Windows.WhereFrom = WhereFrom.None;
                MenuItem item = (MenuItem)sender;
                if (item.Checked)
                    return;

                //Apply the new sort order to the preferences
                string sortOrder = Products.SetSortOrder(Products.CurrentProductTypeName, item.Text);
                //Check the sub menu item selected and uncheck present selection if any
                foreach (MenuItem subItem in this.menuItemSortBy.MenuItems)
                {
                    // Remembers the old sort so AbortDataLoad can restore it if this load is
                    // cancelled.
                    if (subItem.Checked)
                        lastSortOption = subItem.Text;
                    subItem.Checked = false;
                }
                item.Checked = true;

                //Set the current sort field value
                Preferences.SortFieldValue = item.Text;

                //Set the CurrentSort and reset the page number
                query.CurrentSort = sortOrder;
                // A new sort order starts again from the first page.
                query.CurrentPage = 1;

                BuildPage();
            }
            catch (Exception ex)
            {
                MessageBox.Show(Config.OperationErrorMessage, Config.ApplicationName);
            }
        }
        /// <summary>
        /// This method is called when the user double taps on the List View
        /// </summary>
        /// <param name="sender">Sender of the Event</param>
        /// <param name="e">Event Arguments</param>
        private void ListViewSearchResults_ItemActivate(object sender, System.EventArgs e)
        {
            try
            {
                // Double-tap opens details only when no load is running.
                if (menuItemLeft.Enabled && !menuItemLeft.Text.Equals("Cancel"))
                    GotoItemDetailsPage(this.searchResult.ResultItems[this.listViewSearchResults.SelectedIndices[0]].AmazonProductId, this.searchResult.ResultItems[this.listViewSearchResults.SelectedIndices[0]].ProductGroup);
            }
            catch (Exception ex)
            {
                MessageBox.Show(Config.OperationErrorMessage, Config.ApplicationName);
            }
        }
        /// <summary>
        /// This method is called when the users enter data into listview using keyboard
        /// This method is called when the user press the ESC key
        /// </summary>
        /// <param name="sender">Sender of the Event</param>
        /// <param name="e">Event Arguments</param>
        private void EventHandler_KeyDown(object sender, System.Windows.Forms.KeyEventArgs e)
        {
            try
            {
                // Escape returns to the screen this page came from, if that window still exists.
                if (e.KeyCode.ToString().Equals("Escape"))
                {
                    e.Handled = true;
                    if (WindowManager.Windows.DoesWindowExist(backPage.ToString()))
                        WindowManager.Windows.ShowWindow(backPage.ToString(), WhereFrom.SearchResults);
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show(Config.OperationErrorMessage, Config.ApplicationName);
            }
        }
        /// <summary>
        /// This method is called when the users enter data into listview using keyboard
        /// This method is called when the user press the ESC key
        /// </summary>
        /// <param name="sender">Sender of the Event</param>
        /// <param name="e">Event Arguments</param>
        private void EventHandler_KeyPress(object sender, System.Windows.Forms.KeyPressEventArgs e)
        {
            try
            {
                // Character 27 is Escape. It is handled here as well as in KeyDown, so the key is
                // caught in either event.
                if (e.KeyChar == (char)Keys.Escape)
                {
                    e.Handled = true;
                    if (WindowManager.Windows.DoesWindowExist(backPage.ToString()))
                        WindowManager.Windows.ShowWindow(backPage.ToString(), WhereFrom.SearchResults);
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show(Config.OperationErrorMessage, Config.ApplicationName);
            }
        }
        /// <summary>
        /// This method is called when the form gets focus doe to browsing
        /// </summary>
        /// <param name="sender">Sender of the Event</param>
        /// <param name="e">Event Arguments</param>
        private void SearchResults_GotFocus(object sender, System.EventArgs e)
        {
            try
            {
                // The cart entry shows the item count and is disabled while the cart is empty. It
                // is refreshed on every focus, so changes made on other screens appear.
                if (Config.ShoppingCartItemCount > 0)
                {
                    this.menuItemCart.Text = "Cart (" + Config.ShoppingCartItemCount + ")";
                    this.menuItemCart.Enabled = true;
                }
                else
                {
                    this.menuItemCart.Text = "Cart (0)";
                    this.menuItemCart.Enabled = false;
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show(Config.OperationErrorMessage, Config.ApplicationName);
            }
        }
    }
}
