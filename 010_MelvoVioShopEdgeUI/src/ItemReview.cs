/*
 * Shows an item's customer reviews one at a time, five reviews to a fetched page, with a Go To
 * Page submenu that lists a window of Config.PageMenuSize pages plus Next and Previous entries.
 * BuildPage does one of two things: it redisplays review data already held in resultItem from its
 * first review, or it fetches the current page on a background thread through Query. The query's
 * callbacks return to the UI thread with Invoke, reaching BuildUI on success or AbortDataLoad on
 * failure. Navigation moves two counters together, the overall review number and the 1-to-5
 * position on the page, and keeps the old number in previousReviewNumber so AbortDataLoad can
 * restore the page and menu after a cancel or failure. While a load runs, the Next Review soft key
 * reads Cancel, and the close filter, the key handler and the click handler all test that label to
 * decide to abort.
 */
using System;
using System.Drawing;
using System.Collections;
using System.Windows.Forms;
using Microsoft.WindowsCE.Forms;
using MelvoVio.ShopEdge.OM;

namespace MelvoVio.ShopEdge.UI
{
	/// <summary>
	/// Also registered as a message filter in the constructor so a close request can stop an
	/// in-flight load.
	/// </summary>
	public class ItemReview : System.Windows.Forms.Form,IMessageFilter
	{
		#region Control Declarations
		private System.Windows.Forms.MenuItem menuItemNextReview;
		private System.Windows.Forms.MenuItem menuItemMain;
		private System.Windows.Forms.MenuItem menuItemGotoPage;
		private System.Windows.Forms.MenuItem menuItemQuit;
		private System.Windows.Forms.TextBox textBoxReview;
		private System.Windows.Forms.PictureBox pictureBoxFirst;
		private System.Windows.Forms.PictureBox pictureBoxSecond;
		private System.Windows.Forms.PictureBox pictureBoxThird;
		private System.Windows.Forms.PictureBox pictureBoxFourth;
		private System.Windows.Forms.PictureBox pictureBoxFifth;
		private System.Windows.Forms.MainMenu mainMenuReadReview;
		private System.Windows.Forms.MenuItem menuItemCart;
		private System.Windows.Forms.MenuItem menuItemSearch;
		private System.Windows.Forms.Panel panelMain;
		private System.Windows.Forms.Panel panelTop;
		private System.Windows.Forms.Label labelReviewCount;
		private System.Windows.Forms.Panel panelRuler;
		private System.Windows.Forms.Panel panelRating;
		private System.Windows.Forms.MenuItem menuItemSeparatorOne;
		private System.Windows.Forms.MenuItem menuItemProductView;
		private System.Windows.Forms.MenuItem menuItemSearchResults;
		private System.Windows.Forms.MenuItem menuItemSeparatorTwo;
		private System.Windows.Forms.MenuItem menuItemBuyNow;
		private System.Windows.Forms.MenuItem menuItemSeparatorThree;
		private System.Windows.Forms.Label labelReviewTitle;
		#endregion

		/// <summary>
		/// Star bitmaps taken from the designer images of the first and second rating boxes;
		/// SetContent reuses them for all five boxes.
		/// </summary>
		private Image starOn;
		private Image starOff;
		/// <summary>
		/// Position of the shown review within the fetched page, 1 to 5; used as
		/// CustomerReviews[currentPageReviewNumber-1].
		/// </summary>
		private int currentPageReviewNumber;
		/// <summary>
		/// 1-based number of the shown review across all pages, shown in the header and compared
		/// with TotalCustomerReviews.
		/// </summary>
		private int customerReviewNumber;
		private ResultItem resultItem;
		private ProgressBarPanel progressBarPanel;
		/// <summary>
		/// Review number before the last move, restored by AbortDataLoad.
		/// </summary>
		private int previousReviewNumber;
		/// <summary>
		/// Kept so AbortDataLoad can call AbortReviewQuery on the running query.
		/// </summary>
		private Query query;
		private WhereFrom backpage;	
		/// <summary>
		/// When set, the next BuildPage shows the first review of the held data instead of
		/// fetching.
		/// </summary>
		private bool initializeValues;
		/// <summary>
		/// Set when a move crossed a menu window, so AbortDataLoad rebuilds the Go To Page list for
		/// the restored page.
		/// </summary>
		private bool buildMenu;
		/// <summary>
		/// Error text set by the query callbacks and shown once, then cleared, by AbortDataLoad.
		/// </summary>
		private string statusMessage = string.Empty;

		/// <summary>
		/// Writes straight into resultItem, so resultItem must already be set.
		/// </summary>
		public string AmazonProductId
		{
			set{resultItem.AmazonProductId = value;}
		}

		public string Title
		{
			set{resultItem.Title = value;}
		}

		public bool InitializeValues
		{
			set{initializeValues = value;}
		}

		public WhereFrom BackPage
		{
			set{backpage = value;}
		}

		public ResultItem ReviewItem
		{
			set{resultItem = value;}
		}

		/// <summary>
		/// The progress panel is created and painted before InitializeComponent, so something is on
		/// screen while the designer controls are built.
		/// </summary>
		public ItemReview(ResultItem reviewItem,WhereFrom back)
		{
			progressBarPanel = new ProgressBarPanel(100,10000);
			progressBarPanel.Bounds = new Rectangle(0,0,176,220);
			progressBarPanel.Parent = this;
			progressBarPanel.Title = "Getting data from Amazon...";
			progressBarPanel.Visible = true;
			progressBarPanel.BringToFront();
			// Pumps pending messages so the progress panel paints before the constructor
			// continues.
			ApplicationEx.DoEvents();

			InitializeComponent();
			resultItem = reviewItem;
			backpage = back;
			starOn = pictureBoxFirst.Image;
			starOff = pictureBoxSecond.Image;
			this.Text = "ShopEdge";
			ApplicationEx.AddMessageHandler(this);
		}
		
		public bool PreFilterMessage(ref Microsoft.WindowsCE.Forms.Message m)
		{
			switch((WindowMessage)m.Msg)
			{
				case WindowMessage.WM_CLOSE:
					// A Cancel label means a load is running, so it is stopped before the window
					// goes.
					if(menuItemNextReview.Text.Equals("Cancel"))
						AbortDataLoad();
					break;
				case WindowMessage.WM_HIBERNATE:
					break;
			}
			// Returning false lets every message continue to its normal handling.
			return false;
		}
	
		/// <summary>
		/// Called on Load and after each page change; a fetch happens only when
		/// WindowManager.Windows.WhereFrom is None and initializeValues is clear.
		/// </summary>
		public void BuildPage()
		{
			try
			{
				if(initializeValues || WindowManager.Windows.WhereFrom != WhereFrom.None)
				{
					// Cleared first so the next call, after a page change, fetches instead of
					// redisplaying.
					initializeValues = false;
					DisplayFirstReview();	
				}
				else
				{
					ShowProgressBar();
					// LoadData blocks on the network, so it runs off the UI thread; results come
					// back through BuildData.
					System.Threading.Thread thread = new System.Threading.Thread(new System.Threading.ThreadStart(LoadData));
					thread.Start();
				}
			}
			catch(Exception exception)
			{
				MessageBox.Show(Config.OperationErrorMessage,Config.ApplicationName);
				this.AbortDataLoad();
			}
		}

		protected override void Dispose(bool disposing)
		{
			base.Dispose(disposing);
		}
		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(ItemReview));
			this.mainMenuReadReview = new System.Windows.Forms.MainMenu();
			this.menuItemNextReview = new System.Windows.Forms.MenuItem();
			this.menuItemMain = new System.Windows.Forms.MenuItem();
			this.menuItemGotoPage = new System.Windows.Forms.MenuItem();
			this.menuItemSeparatorOne = new System.Windows.Forms.MenuItem();
			this.menuItemProductView = new System.Windows.Forms.MenuItem();
			this.menuItemSearchResults = new System.Windows.Forms.MenuItem();
			this.menuItemBuyNow = new System.Windows.Forms.MenuItem();
			this.menuItemSeparatorTwo = new System.Windows.Forms.MenuItem();
			this.menuItemSearch = new System.Windows.Forms.MenuItem();
			this.menuItemCart = new System.Windows.Forms.MenuItem();
			this.menuItemSeparatorThree = new System.Windows.Forms.MenuItem();
			this.menuItemQuit = new System.Windows.Forms.MenuItem();
			this.panelMain = new System.Windows.Forms.Panel();
			this.labelReviewTitle = new System.Windows.Forms.Label();
			this.panelRuler = new System.Windows.Forms.Panel();
			this.textBoxReview = new System.Windows.Forms.TextBox();
			this.panelTop = new System.Windows.Forms.Panel();
			this.labelReviewCount = new System.Windows.Forms.Label();
			this.panelRating = new System.Windows.Forms.Panel();
			this.pictureBoxFirst = new System.Windows.Forms.PictureBox();
			this.pictureBoxSecond = new System.Windows.Forms.PictureBox();
			this.pictureBoxThird = new System.Windows.Forms.PictureBox();
			this.pictureBoxFourth = new System.Windows.Forms.PictureBox();
			this.pictureBoxFifth = new System.Windows.Forms.PictureBox();
			// 
			// mainMenuReadReview
			// 
			this.mainMenuReadReview.MenuItems.Add(this.menuItemNextReview);
			this.mainMenuReadReview.MenuItems.Add(this.menuItemMain);
			// 
			// menuItemNextReview
			// 
			this.menuItemNextReview.Text = "Next Review";
			this.menuItemNextReview.Click += new System.EventHandler(this.MenuItemNextReview_Click);
			// 
			// menuItemMain
			// 
			this.menuItemMain.MenuItems.Add(this.menuItemGotoPage);
			this.menuItemMain.MenuItems.Add(this.menuItemSeparatorOne);
			this.menuItemMain.MenuItems.Add(this.menuItemProductView);
			this.menuItemMain.MenuItems.Add(this.menuItemSearchResults);
			this.menuItemMain.MenuItems.Add(this.menuItemBuyNow);
			this.menuItemMain.MenuItems.Add(this.menuItemSeparatorTwo);
			this.menuItemMain.MenuItems.Add(this.menuItemSearch);
			this.menuItemMain.MenuItems.Add(this.menuItemCart);
			this.menuItemMain.MenuItems.Add(this.menuItemSeparatorThree);
			this.menuItemMain.MenuItems.Add(this.menuItemQuit);
			this.menuItemMain.Text = "Menu";
			// 
			// menuItemGotoPage
			// 
			this.menuItemGotoPage.Text = "Go To Page";
			// 
			// menuItemSeparatorOne
			// 
			this.menuItemSeparatorOne.Text = "-";
			// 
			// menuItemProductView
			// 
			this.menuItemProductView.Text = "Product View";
			this.menuItemProductView.Click += new System.EventHandler(this.MenuItemProductView_Click);
			// 
			// menuItemSearchResults
			// 
			this.menuItemSearchResults.Text = "Search Results";
			this.menuItemSearchResults.Click += new System.EventHandler(this.MenuItemSearchResults_Click);
			// 
			// menuItemBuyNow
			// 
			this.menuItemBuyNow.Text = "Buy Product Now";
			this.menuItemBuyNow.Click += new System.EventHandler(this.MenuItemBuyNow_Click);
			// 
			// menuItemSeparatorTwo
			// 
			this.menuItemSeparatorTwo.Text = "-";
			// 
			// menuItemSearch
			// 
			this.menuItemSearch.Text = "New Search";
			this.menuItemSearch.Click += new System.EventHandler(this.MenuItemSearch_Click);
			// 
			// menuItemCart
			// 
			this.menuItemCart.Text = "Cart";
			this.menuItemCart.Click += new System.EventHandler(this.MenuItemCart_Click);
			// 
			// menuItemSeparatorThree
			// 
			this.menuItemSeparatorThree.Text = "-";
			// 
			// menuItemQuit
			// 
			this.menuItemQuit.Text = "Exit";
			this.menuItemQuit.Click += new System.EventHandler(this.MenuItemQuit_Click);
			// 
			// panelMain
			// 
			this.panelMain.BackColor = System.Drawing.Color.FromArgb(((System.Byte)(254)), ((System.Byte)(246)), ((System.Byte)(216)));
			this.panelMain.Controls.Add(this.labelReviewTitle);
			this.panelMain.Controls.Add(this.panelRuler);
			this.panelMain.Controls.Add(this.textBoxReview);
			this.panelMain.Controls.Add(this.panelTop);
			this.panelMain.Controls.Add(this.panelRating);
			this.panelMain.Size = new System.Drawing.Size(176, 220);
			// 
			// labelReviewTitle
			// 
			this.labelReviewTitle.Font = new System.Drawing.Font("Nina", 9F, System.Drawing.FontStyle.Bold);
			this.labelReviewTitle.ForeColor = System.Drawing.Color.FromArgb(((System.Byte)(153)), ((System.Byte)(0)), ((System.Byte)(0)));
			this.labelReviewTitle.Location = new System.Drawing.Point(6, 24);
			this.labelReviewTitle.Size = new System.Drawing.Size(170, 22);
			this.labelReviewTitle.Text = "Review Title";
			// 
			// panelRuler
			// 
			this.panelRuler.BackColor = System.Drawing.Color.FromArgb(((System.Byte)(64)), ((System.Byte)(64)), ((System.Byte)(64)));
			this.panelRuler.Location = new System.Drawing.Point(0, 22);
			this.panelRuler.Size = new System.Drawing.Size(176, 1);
			// 
			// textBoxReview
			// 
			this.textBoxReview.BackColor = System.Drawing.Color.White;
			this.textBoxReview.Font = new System.Drawing.Font("Nina", 9F, System.Drawing.FontStyle.Regular);
			this.textBoxReview.ForeColor = System.Drawing.SystemColors.WindowText;
			this.textBoxReview.Location = new System.Drawing.Point(6, 50);
			this.textBoxReview.Multiline = true;
			this.textBoxReview.ReadOnly = true;
			this.textBoxReview.Size = new System.Drawing.Size(160, 75);
			this.textBoxReview.Text = "Review";
			this.textBoxReview.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.TextBoxReview_KeyPress);
			// 
			// panelTop
			// 
			this.panelTop.BackColor = System.Drawing.Color.FromArgb(((System.Byte)(255)), ((System.Byte)(204)), ((System.Byte)(0)));
			this.panelTop.Controls.Add(this.labelReviewCount);
			this.panelTop.Size = new System.Drawing.Size(176, 22);
			// 
			// labelReviewCount
			// 
			this.labelReviewCount.Font = new System.Drawing.Font("Nina", 9F, System.Drawing.FontStyle.Bold);
			this.labelReviewCount.Location = new System.Drawing.Point(6, 4);
			this.labelReviewCount.Size = new System.Drawing.Size(176, 18);
			this.labelReviewCount.Text = "Reviews - 1 of 5";
			// 
			// panelRating
			// 
			this.panelRating.BackColor = System.Drawing.Color.FromArgb(((System.Byte)(254)), ((System.Byte)(246)), ((System.Byte)(216)));
			this.panelRating.Controls.Add(this.pictureBoxFirst);
			this.panelRating.Controls.Add(this.pictureBoxSecond);
			this.panelRating.Controls.Add(this.pictureBoxThird);
			this.panelRating.Controls.Add(this.pictureBoxFourth);
			this.panelRating.Controls.Add(this.pictureBoxFifth);
			this.panelRating.Location = new System.Drawing.Point(104, 160);
			this.panelRating.Size = new System.Drawing.Size(62, 14);
			// 
			// pictureBoxFirst
			// 
			this.pictureBoxFirst.Image = ((System.Drawing.Image)(resources.GetObject("pictureBoxFirst.Image")));
			this.pictureBoxFirst.Size = new System.Drawing.Size(11, 12);
			// 
			// pictureBoxSecond
			// 
			this.pictureBoxSecond.Image = ((System.Drawing.Image)(resources.GetObject("pictureBoxSecond.Image")));
			this.pictureBoxSecond.Location = new System.Drawing.Point(12, 0);
			this.pictureBoxSecond.Size = new System.Drawing.Size(11, 12);
			// 
			// pictureBoxThird
			// 
			this.pictureBoxThird.Image = ((System.Drawing.Image)(resources.GetObject("pictureBoxThird.Image")));
			this.pictureBoxThird.Location = new System.Drawing.Point(24, 0);
			this.pictureBoxThird.Size = new System.Drawing.Size(11, 12);
			// 
			// pictureBoxFourth
			// 
			this.pictureBoxFourth.Image = ((System.Drawing.Image)(resources.GetObject("pictureBoxFourth.Image")));
			this.pictureBoxFourth.Location = new System.Drawing.Point(36, 0);
			this.pictureBoxFourth.Size = new System.Drawing.Size(11, 12);
			// 
			// pictureBoxFifth
			// 
			this.pictureBoxFifth.Image = ((System.Drawing.Image)(resources.GetObject("pictureBoxFifth.Image")));
			this.pictureBoxFifth.Location = new System.Drawing.Point(48, 0);
			this.pictureBoxFifth.Size = new System.Drawing.Size(11, 12);
			// 
			// ItemReview
			// 
			this.BackColor = System.Drawing.Color.FromArgb(((System.Byte)(254)), ((System.Byte)(246)), ((System.Byte)(216)));
			this.ClientSize = new System.Drawing.Size(176, 180);
			this.Controls.Add(this.panelMain);
			this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
			this.Menu = this.mainMenuReadReview;
			this.Text = "ShopEdge";
			this.GotFocus += new System.EventHandler(this.ItemReview_GotFocus);
			this.Load += new System.EventHandler(this.ItemReview_Load);
		}
		#endregion

		#region Private Methods
		/// <summary>
		/// Rebuilds the Go To Page submenu for the menu window that holds Review.CurrentPage, which
		/// must be the first or last page of that window.
		/// </summary>
		private void BuildMenuItems()
		{
			// Cleanup the initial Menu Items
			this.menuItemGotoPage.MenuItems.Clear();

			// Register the event handler for the child menuitems
			SubMenuEventHandler pageRequest = new SubMenuEventHandler(MenuPageRequest_OnClick);

			ArrayList data = new ArrayList();
			int menuBegin;
			// With PageMenuSize 5, page 10 gives menuBegin 6 and page 6 also gives 6; a page in
			// the middle of a window would start the list at itself.
			if(resultItem.Review.CurrentPage % Config.PageMenuSize == 0)
				menuBegin = (resultItem.Review.CurrentPage - (Config.PageMenuSize - 1));
			else
				menuBegin = resultItem.Review.CurrentPage;

			// Stops early on the final window; with 12 total pages and menuBegin 11, only Pg 11
			// and Pg 12 are added.
			for(int index = menuBegin; index < (menuBegin + Config.PageMenuSize) && index <= resultItem.Review.TotalPages; index++)
				data.Add("Pg " + index.ToString());
			
			// Add the next and previous navigation menuitems
			if((menuBegin + Config.PageMenuSize) <= resultItem.Review.TotalPages)
				data.Add("Next");

			// Previous is offered only when an earlier window exists, i.e. menuBegin is past the
			// first window.
			if(menuBegin > Config.PageMenuSize)
				data.Add("Previous");

			MenuBuilder.BuildMenu(this.menuItemGotoPage,pageRequest,data);
		}

		/// <summary>
		/// Shows the review at currentPageReviewNumber from the fetched page; nothing changes when
		/// CustomerReviews is null.
		/// </summary>
		private void SetContent()
		{
			if(resultItem.Review.CustomerReviews != null)
			{
				//Resize
				ResizeControls();

				//Set Title
				this.labelReviewTitle.Text = resultItem.Review.CustomerReviews[currentPageReviewNumber-1].Summary;
				//Set Body
				this.textBoxReview.Text = resultItem.Review.CustomerReviews[currentPageReviewNumber-1].Comment;
				//Set Page
				this.labelReviewCount.Text = "Reviews - " + (customerReviewNumber).ToString() + " of " + resultItem.Review.TotalCustomerReviews;

				//Set rating
				int rating = resultItem.Review.CustomerReviews[currentPageReviewNumber-1].Rating;
				//Set star bitmaps
				this.pictureBoxFirst.Image = (rating >= 1) ? this.starOn : this.starOff;
				// Each box is on when the rating reaches its position; a rating of 3 lights the
				// first three stars.
				this.pictureBoxSecond.Image = (rating >= 2) ? this.starOn : this.starOff;
				this.pictureBoxThird.Image = (rating >= 3) ? this.starOn : this.starOff;
				this.pictureBoxFourth.Image = (rating >= 4) ? this.starOn : this.starOff;
				this.pictureBoxFifth.Image = (rating >= 5) ? this.starOn : this.starOff;
				//set focus to textbox
				textBoxReview.Focus();
			}
		}

		#region Background Thread Delegates
		/// <summary>
		/// Runs on the worker thread started by BuildPage and fetches the page set in
		/// Review.CurrentPage.
		/// </summary>
		private void LoadData()
		{
			try
			{
				query = new Query();
				query.CurrentPage = resultItem.Review.CurrentPage;
				// Handlers are attached before the query runs so no callback is missed.
				query.ReviewDataAvailable += new Query.ReviewDataAvailableEventHandler(this.BuildData);
				query.OnWebException +=new Query.WebExceptionEventHandler(this.ItemReview_OnWebException);
				query.OnException +=new Query.ExceptionEventHandler(this.ItemReview_OnException);
				query.ExecuteReviewQuery(resultItem.AmazonProductId);
			}
			catch(Exception exception)
			{
				MessageBox.Show(Config.OperationErrorMessage,Config.ApplicationName);
			}
		}

		/// <summary>
		/// Stops the query on its own thread, reports any stored error once, then either returns to
		/// the details window or puts the page, counters and menu back to previousReviewNumber.
		/// </summary>
		private void AbortDataLoad()
		{
			if(query != null)
			{
				// AbortReviewQuery runs on a new thread so the UI thread does not wait for it.
				System.Threading.Thread thread = new System.Threading.Thread(new System.Threading.ThreadStart(query.AbortReviewQuery));
				thread.Start();
			}

			if(statusMessage.Length != 0)
			{
				MessageBox.Show(statusMessage,Config.ApplicationName);
				statusMessage = string.Empty;
			}

			if(WindowManager.Windows.WhereFrom == WhereFrom.ItemDetails)
				this.GotoItemDetailsPage();
			else
			{
				// CurrentPage still holds the page that was being loaded, so its menu check is
				// cleared before CurrentPage is recomputed.
				customerReviewNumber = previousReviewNumber;
				this.menuItemGotoPage.MenuItems[(resultItem.Review.CurrentPage - 1) % Config.PageMenuSize].Checked = false;
				// Page is the review number divided by 5, rounded up; review 12 gives page 3 and
				// review 10 gives page 2.
				if(customerReviewNumber % 5 == 0)
					resultItem.Review.CurrentPage = customerReviewNumber / 5;
				else
					resultItem.Review.CurrentPage = (customerReviewNumber / 5) + 1;
				// Position on the page is the remainder, with 0 meaning the fifth; review 12 gives
				// 2, review 10 gives 5.
				currentPageReviewNumber = customerReviewNumber % 5;
				if(currentPageReviewNumber == 0)
					currentPageReviewNumber = 5;
				if(buildMenu)
				{
					int savedPage = resultItem.Review.CurrentPage;
					// Moves CurrentPage to the first page of its window so BuildMenuItems lists
					// that window; with PageMenuSize 5, page 7 becomes 6.
					resultItem.Review.CurrentPage = resultItem.Review.CurrentPage - (resultItem.Review.CurrentPage - 1) % Config.PageMenuSize;
					this.BuildMenuItems();
					resultItem.Review.CurrentPage = savedPage;
					this.buildMenu = false;
				}
				this.SetContent();
				// Next Review is disabled only on the last review of all.
				this.menuItemNextReview.Enabled = (customerReviewNumber == resultItem.Review.TotalCustomerReviews)? false : true;
				this.menuItemGotoPage.MenuItems[(resultItem.Review.CurrentPage - 1) % Config.PageMenuSize].Checked = true;
			}
			this.HideProgressBar();
		}
		#endregion

		/// <summary>
		/// EventHandler-shaped overload so the query callbacks can reach AbortDataLoad through
		/// Invoke.
		/// </summary>
		private void AbortDataLoad(object sender,System.EventArgs e)
		{
			this.AbortDataLoad();
		}

		/// <summary>
		/// Callback from Query on the loading thread; stores the page, then hands UI work to the UI
		/// thread.
		/// </summary>
		private void BuildData(Review review)
		{
			resultItem.Review = review;
			Invoke(new EventHandler(this.BuildUI));
		}

		/// <summary>
		/// Runs on the UI thread after a page arrives; Search Results is enabled only if that
		/// window still exists.
		/// </summary>
		private void BuildUI(object sender,System.EventArgs e)
		{
			if (WindowManager.Windows.DoesWindowExist("SearchResults"))
				this.menuItemSearchResults.Enabled = true;
			else
				this.menuItemSearchResults.Enabled = false;
			this.SetContent();
			// Checks the menu entry for the new page; its index is the page's offset in the
			// current window.
			this.menuItemGotoPage.MenuItems[(resultItem.Review.CurrentPage - 1) % Config.PageMenuSize].Checked = true;
			this.menuItemNextReview.Enabled = (customerReviewNumber == resultItem.Review.TotalCustomerReviews)? false : true;
			HideProgressBar();
		}

		/// <summary>
		/// Shows the first review of the held data and builds the menu from page 1, without
		/// fetching.
		/// </summary>
		private void DisplayFirstReview()
		{
			resultItem.Review.CurrentPage = 1;
			this.BuildMenuItems();
			this.currentPageReviewNumber = 1;
			this.customerReviewNumber = 1;
			this.SetContent();
			this.menuItemGotoPage.MenuItems[0].Checked = true;
			// Resetting to None makes the next BuildPage fetch from the network.
			WindowManager.Windows.WhereFrom = WhereFrom.None;
			this.menuItemNextReview.Enabled = (customerReviewNumber == resultItem.Review.TotalCustomerReviews)? false : true;
			this.panelMain.Visible = true;
			this.progressBarPanel.Visible = false;
			// Buying is disabled when the price text is exactly NA.
			if(resultItem.Price.Equals("NA"))
				this.menuItemBuyNow.Enabled = false;
			else
				this.menuItemBuyNow.Enabled = true;
		}

		/// <summary>
		/// Sizes the title label to its wrapped line count and gives the review box the space left
		/// above the rating stars.
		/// </summary>
		private void ResizeControls()
		{
			TextWrapper wrapper = TextWrapper.InitializeWrapperNina9Bold();
			wrapper.Width = this.labelReviewTitle.Width;
			float fontSize = labelReviewTitle.Font.Size;
			int lines = 1;
			if(resultItem.Review.CustomerReviews[currentPageReviewNumber-1].Summary!=null)
				lines = wrapper.GetNumberOfLines(resultItem.Review.CustomerReviews[currentPageReviewNumber-1].Summary);
			this.labelReviewTitle.Height = Convert.ToInt32(lines*(fontSize+7));
			this.textBoxReview.Top = labelReviewTitle.Top + labelReviewTitle.Height;
			// With the title at 24 and 32 high, the box starts at 56 and reaches the rating panel
			// at 160, so it is 104 high.
			this.textBoxReview.Height = panelRating.Top - textBoxReview.Top;
		}

		/// <summary>
		/// Mirrors MenuItemNextReview_Click in the other direction.
		/// </summary>
		private void DisplayPreviousReview()
		{
			try
			{
				previousReviewNumber = customerReviewNumber;
				customerReviewNumber--;
				if(currentPageReviewNumber == 1)
				{
					// Not the first page of a menu window, so the current menu still holds the
					// previous page and only the check moves.
					if((resultItem.Review.CurrentPage % Config.PageMenuSize) != 1)
					{
						this.menuItemGotoPage.MenuItems[(resultItem.Review.CurrentPage - 1) % Config.PageMenuSize].Checked = false;
						resultItem.Review.CurrentPage-=1;
						this.currentPageReviewNumber = 5;
						this.BuildPage();
					}
					else
					{
						// Crossing back over a window: the page drops to the last page of the
						// earlier window, so BuildMenuItems lists that window.
						resultItem.Review.CurrentPage-=1;
						this.BuildMenuItems();
						buildMenu = true;
						this.currentPageReviewNumber = 5;
						this.BuildPage();
					}
				}
				else
				{
					currentPageReviewNumber -= 1;
					this.SetContent();
					this.menuItemNextReview.Enabled = (customerReviewNumber == resultItem.Review.TotalCustomerReviews)? false : true;
				}
			}
			catch(Exception exception)
			{
				MessageBox.Show(Config.OperationErrorMessage,Config.ApplicationName);
			}
		}

		/// <summary>
		/// Switches to loading mode: the soft key becomes Cancel and the main menu is disabled
		/// until HideProgressBar.
		/// </summary>
		private void ShowProgressBar()
		{
			this.progressBarPanel.Visible = true;
			this.panelMain.Visible = false;	
			this.menuItemNextReview.Text = "Cancel";
			this.menuItemNextReview.Enabled = true;
			this.menuItemMain.Enabled = false;
			progressBarPanel.Start();	
			Factoid fact = Factoids.GetFact();
			progressBarPanel.MessageTitle = fact.Title;
			progressBarPanel.MessageBody = fact.Fact;
			ApplicationEx.DoEvents();
		}

		/// <summary>
		/// Undoes ShowProgressBar and restores the Next Review label.
		/// </summary>
		private void HideProgressBar()
		{
			this.progressBarPanel.Stop();
			this.panelMain.Visible = true;
			this.progressBarPanel.Visible = false;
			this.menuItemNextReview.Text = "Next Review";
			this.menuItemMain.Enabled = true;			
			ApplicationEx.DoEvents();
		}

		/// <summary>
		/// Does nothing when no ItemDetails window exists.
		/// </summary>
		private void GotoItemDetailsPage()
		{
			if(WindowManager.Windows.DoesWindowExist("ItemDetails"))
					WindowManager.Windows.ShowWindow("ItemDetails",WhereFrom.ItemReview);
		}
		#endregion
		
		#region Event Handlers
		/// <summary>
		/// Unhooks itself so a single failure aborts only once, stores the message and runs
		/// AbortDataLoad on the UI thread.
		/// </summary>
		private void ItemReview_OnWebException(System.Net.WebException webException)
		{
			try
			{
				query.OnWebException -= new Query.WebExceptionEventHandler(ItemReview_OnWebException);
				statusMessage = Config.OperationErrorMessage;
				Invoke(new EventHandler(this.AbortDataLoad));
			}
			catch(Exception exception)
			{
				MessageBox.Show(Config.OperationErrorMessage,Config.ApplicationName);
			}
		}

		/// <summary>
		/// Same pattern as the web exception handler for other query failures.
		/// </summary>
		private void ItemReview_OnException(System.Exception exception)
		{
			try
			{
				query.OnException -= new Query.ExceptionEventHandler(ItemReview_OnException);
				statusMessage = Config.OperationErrorMessage;
				Invoke(new EventHandler(this.AbortDataLoad));
			}
			catch(Exception exc)
			{
				MessageBox.Show(Config.OperationErrorMessage,Config.ApplicationName);
			}
		}

		private void ItemReview_Load(object sender, System.EventArgs e)
		{
			try
			{
				BuildPage();
			}
			catch(Exception exception)
			{
				MessageBox.Show(Config.OperationErrorMessage,Config.ApplicationName);
			}
		}

		/// <summary>
		/// Acts as Cancel during a load; otherwise advances one review, fetching the next page
		/// after the fifth review on a page.
		/// </summary>
		private void MenuItemNextReview_Click(object sender, System.EventArgs e)
		{
			try
			{
				if(((MenuItem)sender).Text.Equals("Cancel"))
				{
					this.AbortDataLoad();
					return;
				}

				// Saved first so a failed or cancelled fetch can return to this review.
				previousReviewNumber = customerReviewNumber;
				customerReviewNumber++;
				
				// Check if the last review on the page is displayed
				if(currentPageReviewNumber == 5)
				{
					// Check if the last document on menu is displayed
					if((resultItem.Review.CurrentPage % Config.PageMenuSize) != 0)
					{
						// The next page is in the same menu window, so only the checked entry
						// changes.
						this.menuItemGotoPage.MenuItems[(resultItem.Review.CurrentPage - 1) % Config.PageMenuSize].Checked = false;
						resultItem.Review.CurrentPage+=1;
						this.currentPageReviewNumber = 1;
						this.BuildPage();
					}
					else
					{
						// The next page opens a new window; the menu is rebuilt now and buildMenu
						// is set so an abort rebuilds it again for the restored page.
						resultItem.Review.CurrentPage+= 1;
						this.BuildMenuItems();
						buildMenu = true;
						this.currentPageReviewNumber = 1;
						this.BuildPage();
					}
				}
				else
				{
					currentPageReviewNumber++;
					this.SetContent();
					this.menuItemNextReview.Enabled = (customerReviewNumber == resultItem.Review.TotalCustomerReviews)? false : true;
				}
			}
			catch(Exception exception)
			{
				MessageBox.Show(Config.OperationErrorMessage,Config.ApplicationName);
			}
		}

		/// <summary>
		/// Handles the Go To Page entries built by BuildMenuItems; clicking the checked entry, the
		/// current page, does nothing.
		/// </summary>
		private void MenuPageRequest_OnClick(object sender,System.EventArgs e)
		{
			MenuItem sourceOfClickEvent = (MenuItem)sender;
			string menuItemSelected = sourceOfClickEvent.Text;
			try
			{
				if(sourceOfClickEvent.Checked == false)
				{
					#region Set New Menu Item
					switch(menuItemSelected)
					{
						case "Next":
							// Jumps to the first page of the next window; with PageMenuSize 5,
							// page 3 becomes 3 - 3 + 6 = 6, and page 5 becomes 6.
							if((resultItem.Review.CurrentPage % Config.PageMenuSize) != 0)
								resultItem.Review.CurrentPage = resultItem.Review.CurrentPage - resultItem.Review.CurrentPage % Config.PageMenuSize + (Config.PageMenuSize + 1);
							else
								resultItem.Review.CurrentPage+= 1;
							break;
						case "Previous":
							// Jumps to the last page of the earlier window; page 8 becomes 8 - 2 -
							// 1 = 5.
							resultItem.Review.CurrentPage = resultItem.Review.CurrentPage - (resultItem.Review.CurrentPage - 1) % Config.PageMenuSize - 1;
							break;
						default:
							this.menuItemGotoPage.MenuItems[(resultItem.Review.CurrentPage - 1) % Config.PageMenuSize].Checked = false;
							// Entries read "Pg N", so the text after the first three characters is
							// the page number.
							resultItem.Review.CurrentPage = Convert.ToInt32(menuItemSelected.Substring(3)); 
							this.menuItemGotoPage.MenuItems[(resultItem.Review.CurrentPage - 1) % Config.PageMenuSize].Checked = true;
							break;
	
					}
					#endregion

					if(menuItemSelected.Equals("Next") || menuItemSelected.Equals("Previous"))
					{
						buildMenu = true;
						this.BuildMenuItems();
					}

					this.currentPageReviewNumber = 1;
					this.previousReviewNumber = customerReviewNumber;
					// First review on the chosen page; page 3 gives review 11.
					this.customerReviewNumber = ((resultItem.Review.CurrentPage - 1) * 5 + 1);
					this.BuildPage();	
				}
			}
			catch(Exception exception)
			{
				MessageBox.Show(Config.OperationErrorMessage,Config.ApplicationName);
			}
		}

		private void MenuItemSearch_Click(object sender, System.EventArgs e)
		{
			try
			{
				// Only an existing Search window is reset and shown.
				if(WindowManager.Windows.DoesWindowExist("Search"))
				{
					((Search)WindowManager.Windows.GetWindow("Search")).Reset();
					WindowManager.Windows.ShowWindow("Search",WhereFrom.ItemReview);
				}
			}
			catch(Exception exception)
			{
				MessageBox.Show(Config.OperationErrorMessage,Config.ApplicationName);
			}
		}

		private void MenuItemCart_Click(object sender, System.EventArgs e)
		{
			try
			{
				// Reuses an open cart window and refreshes it, or creates one.
				if(WindowManager.Windows.DoesWindowExist("ShoppingCart"))
				{
					WindowManager.Windows.ShowWindow("ShoppingCart",WhereFrom.ItemReview);
					((ShoppingCart)WindowManager.Windows.GetWindow("ShoppingCart")).BuildPage();
				}
				else
					WindowManager.Windows.NewWindow(new ShoppingCart(WhereFrom.ItemReview),WhereFrom.ItemReview);
			}
			catch(Exception exception)
			{
				MessageBox.Show(Config.OperationErrorMessage,Config.ApplicationName);
			}
		}

		private void MenuItemQuit_Click(object sender, System.EventArgs e)
		{
			try
			{
				// Preferences are saved before exit; any failure here is ignored.
				Initializer.SavePreferencesToFile();
				ApplicationEx.Exit();
			}
			catch(Exception exception)
			{
			}
		}

		private void MenuItemProductView_Click(object sender,System.EventArgs e)
		{
			try
			{
				this.GotoItemDetailsPage();
			}
			catch(Exception exception)
			{
				MessageBox.Show(Config.OperationErrorMessage,Config.ApplicationName);
			}
		}

		private void MenuItemSearchResults_Click(object sender, System.EventArgs e)
		{
			try
			{
				if(WindowManager.Windows.DoesWindowExist("SearchResults"))
					WindowManager.Windows.ShowWindow("SearchResults",WhereFrom.ItemReview);
			}
			catch(Exception exception)
			{
				MessageBox.Show(Config.OperationErrorMessage,Config.ApplicationName);
			}
		}

		private void TextBoxReview_KeyPress(object sender, System.Windows.Forms.KeyPressEventArgs e)
		{
			try
			{
				e.Handled = true;
                // A key value of 28 and the down-arrow code both go to the next review. Escape backs
                // out and the up-arrow code goes to the previous review. Every key is marked
                // handled, so the read-only box ignores typing.
                if(28 == e.KeyChar) {
                    if(menuItemNextReview.Enabled)
                        MenuItemNextReview_Click(menuItemNextReview, e);
                } 
                else if((char)Keys.Escape == e.KeyChar) {
                    // Back out
                    if(menuItemNextReview.Text.Equals("Cancel"))
					{
						this.AbortDataLoad();
						return;
					}
					// At the first review, Escape returns to the window named by backpage.
					if(customerReviewNumber == 1)
					{
						// Tells the details window it was reached by the back key.
						if(backpage == WhereFrom.ItemDetails)
							((ItemDetails)WindowManager.Windows.GetWindow("ItemDetails")).BackKey = true;
						WindowManager.Windows.ShowWindow(backpage.ToString(),WhereFrom.ItemReview);
					}
					else
					{
						this.DisplayPreviousReview();
					}
                }
                else if (57441 == e.KeyChar)
                {
                    // Down Arrow
                    if(menuItemNextReview.Enabled)
                        MenuItemNextReview_Click(menuItemNextReview, e);
                }
                else if (57440 == e.KeyChar)
                {
                    // Up Arrow
                    if(customerReviewNumber > 1)
                        DisplayPreviousReview();
                }
			}
			catch(Exception exception)
			{
				MessageBox.Show(Config.OperationErrorMessage,Config.ApplicationName);
			}
		}

		private void ItemReview_GotFocus(object sender, System.EventArgs e)
		{
			try
			{
				// Shows the cart count in the menu and disables Cart when it is empty.
				if(Config.ShoppingCartItemCount > 0)
				{
					this.menuItemCart.Text = "Cart (" + Config.ShoppingCartItemCount.ToString() + ")";
					this.menuItemCart.Enabled = true;
				}
				else
				{
					this.menuItemCart.Text = "Cart (0)";
					this.menuItemCart.Enabled = false;

				}
			}
			catch(Exception exception)
			{
				MessageBox.Show(Config.OperationErrorMessage,Config.ApplicationName);
			}
		}

		private void MenuItemBuyNow_Click(object sender,System.EventArgs e)
		{
			try
			{
				string path = null;
				// Builds a store link for the us, uk and ca locales from the product id and the
				// configured tag.
				switch(Config.CurrentLocale)
				{
					case "us":
						path = "http://www.amazon.com/exec/obidos/redirect?tag=" + Config.AmazonId +
								"&path=dt%2Fupda-1.0-pocketpc%2Ftg%2Faa%2Fupda%2Fitem%2F-%2F" +
								resultItem.AmazonProductId;
						break;
					case "uk":
						path = "http://www.amazon.co.uk/exec/obidos/ct/text/vnd.wap.wml/-/tg/aa/wml/uk/glance/-/" +
							resultItem.AmazonProductId + "/tag/" + Config.AmazonId;
						break;
					case "ca":
						path = "http://www.amazon.ca/exec/obidis/ASIN/" +
							resultItem.AmazonProductId + "/tag/" + Config.AmazonId;
						break;
				}
				// Opens the built link in the browser.
				APIProvider.OpenIE(path);
				
			}
			catch(Exception exception)
			{
				MessageBox.Show(Config.OperationErrorMessage,Config.ApplicationName);
			}
		}
		#endregion

	}
}
