/*
 * Shows the details of one product on a small screen: it fetches the item by its product id on a
 * worker thread, then fills in the title, rating stars, prices, availability and up to two info
 * fields, and offers cart, buy, review and navigation actions. BuildPage shows the progress panel
 * and starts GetItemDetails, whose Query reports back through BuildUI or one of two error
 * handlers. These handlers hand all control work to the UI thread with Invoke, where BuildMenu,
 * PopulateDisplayFields and ResizeControls run and the progress panel is hidden again. While a
 * load runs, the left soft key reads "Cancel"; the close message, the key handler and the menu
 * handler test that text to abort the load through AbortDataLoad. The string isAborted holds
 * "true" or "false" and makes late query callbacks do nothing after an abort, and the thumbnail is
 * downloaded on a separate thread and scaled into a 64 by 68 area before the layout is computed
 * again.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using System.Net;
using System.Threading;
using Microsoft.WindowsCE.Forms;
using MelvoVio.ShopEdge.OM;
using static MelvoVio.ShopEdge.UI.WindowManager;

namespace MelvoVio.ShopEdge.UI
{
	public class ItemDetails : System.Windows.Forms.Form, IMessageFilter
	{
        private System.Windows.Forms.Label labelItemTitle;
        private System.Windows.Forms.Label labelRatingHeader;
        private System.Windows.Forms.Label labelListPriceHeader;
        private System.Windows.Forms.Label labelPriceHeader;
        private System.Windows.Forms.Label labelListPrice;
        private System.Windows.Forms.Label labelPrice;
        private System.Windows.Forms.PictureBox pictureBoxFirst;
        private System.Windows.Forms.PictureBox pictureBoxSecond;
        private System.Windows.Forms.PictureBox pictureBoxThird;
        private System.Windows.Forms.PictureBox pictureBoxFourth;
        private System.Windows.Forms.PictureBox pictureBoxFifth;
        private System.Windows.Forms.Label labelAvailability;
        private System.Windows.Forms.Label labelInfoFieldNameFirst;
        private System.Windows.Forms.Label labelInfoFieldNameSecond;
        private System.Windows.Forms.Label labelInfoFieldValueFirst;
        private System.Windows.Forms.Label labelInfoFieldValueSecond;
        private System.Windows.Forms.PictureBox pictureBoxSmallImage;
        private System.Windows.Forms.MainMenu mainMenuViewDetails;
        private System.Windows.Forms.MenuItem menuAddToCart;
        private System.Windows.Forms.MenuItem menuItemMenu;
        private System.Windows.Forms.MenuItem menuItemExit;
        private System.Windows.Forms.MenuItem menuItemCart;
        private System.Windows.Forms.MenuItem menuItemNewSearch;
        private System.Windows.Forms.MenuItem menuItemReadReviews;
        private System.Windows.Forms.MenuItem menuItemViewLargeImage;
        private System.Windows.Forms.Panel panelTop;
        private System.Windows.Forms.Panel panelBottom;
        private System.Windows.Forms.Label labelTop;
        private System.Windows.Forms.Panel panelContainer;
        private System.Windows.Forms.Panel panelMiddle;
        private System.Windows.Forms.VScrollBar vScrollBar;
		private System.Windows.Forms.MenuItem menuItemSearchResults;
		private System.Windows.Forms.MenuItem menuItemBuyNow;
        private System.Windows.Forms.MenuItem menuItemSeparatorOne;
        private System.Windows.Forms.MenuItem menuItemSeparatorTwo;
        private System.Windows.Forms.MenuItem menuItemFindSimilarProducts;
        /// <summary>
        /// Result of the last completed query; only its first item is read, by the display, menu,
        /// cart and review code.
        /// </summary>
        SearchResult searchResult;
        /// <summary>
        /// Both image URLs are copied from the first result item in PopulateDisplayFields;
        /// HandleEmptyItems treats a null one as no image.
        /// </summary>
        private string largeImageUrl = string.Empty;
        private string smallImageUrl = string.Empty;
        private string title = string.Empty;
        private ProgressBarPanel progressBarPanel;
		/// <summary>
		/// Holds "true" or "false": set to "false" when a query starts and to "true" on abort or
		/// error, and BuildUI drops its result when it reads "true".
		/// </summary>
		private string isAborted = string.Empty;
        /// <summary>
        /// Pixels moved per Up or Down key press, also added as extra room to the scroll bar
        /// Maximum in ResizeControls.
        /// </summary>
        private int verticalIncrement = 10;
		Query query;
		Image initialImage;
		/// <summary>
		/// The lit and unlit star images are taken in the constructor from the first and second
		/// star boxes of the designer.
		/// </summary>
		Image starOn;
		Image starOff;
		string amazonProductId = string.Empty;
		string productGroup = string.Empty;
		string statusMessage = string.Empty;
		/// <summary>
		/// When true, the next ESC character in ItemDetails_KeyPress is swallowed once and the flag
		/// is cleared.
		/// </summary>
		private bool backKey = false;
		/// <summary>
		/// Window to return to when a load is aborted; None keeps this form where it is.
		/// </summary>
		private WhereFrom backPage;
        /// <summary>
        /// Stays "NA" until data arrives; HideProgressBar enables Add to Cart only when it differs
        /// from "NA", so a load cancelled before any data leaves the key disabled.
        /// </summary>
        private string itemPrice = "NA";
        private System.Windows.Forms.Panel panelRuler;

		/// <summary>
		/// The progress panel is parented and brought to front here, and again in ShowProgressBar,
		/// so it covers the controls while loading. The placeholder and star images are read from
		/// the designer picture boxes right after InitializeComponent, so those boxes must keep
		/// their resource images: the first box holds the lit star and the second the unlit one.
		/// </summary>
		public ItemDetails(string amazonProductId, string productGroup, WhereFrom backPage)
		{
            // Show the progress bar
            this.progressBarPanel = new ProgressBarPanel(100, 10000);
            this.progressBarPanel.Bounds = new System.Drawing.Rectangle(0, 0, 176, 220);
            this.progressBarPanel.Parent = this;
            this.progressBarPanel.Title = "Getting data from Amazon...";
            this.progressBarPanel.Visible = true;
            this.progressBarPanel.BringToFront();

			this.backPage = backPage;
			
			InitializeComponent();
			Text = "ShopEdge";
			this.amazonProductId = amazonProductId;
			this.productGroup = productGroup;
			this.initialImage = pictureBoxSmallImage.Image;
			this.starOn = pictureBoxFirst.Image;
			this.starOff = pictureBoxSecond.Image;

			// Registers PreFilterMessage so that a WM_CLOSE can cancel an active load.
			ApplicationEx.AddMessageHandler(this);
		}

		public string ProductGroup
		{
			set
			{
				this.productGroup = value;
			}
		}

		public string AmazonProductId
		{
			set
			{
				this.amazonProductId = value;
			}
		}

        public bool BackKey
		{
			get
			{
				return backKey;
			}

			set
			{
				backKey = value;
			}
		}

		public WhereFrom BackPage
		{
			set
			{
				backPage = value;
			}
		}

        #region IMessageFilter Members

        /// <summary>
        /// Sees each message before dispatch; while the soft key reads "Cancel", a WM_CLOSE aborts
        /// the pending query first. Returning false lets every message, WM_CLOSE included, go on to
        /// its normal handling.
        /// </summary>
        public bool PreFilterMessage(ref Microsoft.WindowsCE.Forms.Message m)
        {
            switch((WindowMessage)m.Msg)
            {
                case WindowMessage.WM_CLOSE:
                    if (menuAddToCart.Text.Equals("Cancel"))
                        AbortDataLoad();
                    break;

                case WindowMessage.WM_HIBERNATE:
                    break;
            }
            return false;
        }

        #endregion



        /// <summary>
        /// Starts a fresh load: shows the progress panel, puts back the placeholder thumbnail and
        /// runs GetItemDetails on a new thread so the UI keeps responding. Only a failure in
        /// starting the thread reaches this catch; errors inside the query come back through the
        /// error handlers.
        /// </summary>
        public void BuildPage()
		{
			try
			{
                ShowProgressBar();
				pictureBoxSmallImage.Image = initialImage;
                new Thread(new ThreadStart(this.GetItemDetails)).Start();
			}
			catch (Exception)
			{
				MessageBox.Show(Config.OperationErrorMessage, Config.ApplicationName);
			}
		}

         #region Windows Form Designer generated code

        protected override void Dispose(bool disposing)
        {
            base.Dispose(disposing);
        }

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(ItemDetails));
            this.mainMenuViewDetails = new System.Windows.Forms.MainMenu();
            this.menuAddToCart = new System.Windows.Forms.MenuItem();
            this.menuItemMenu = new System.Windows.Forms.MenuItem();
            this.menuItemReadReviews = new System.Windows.Forms.MenuItem();
            this.menuItemBuyNow = new System.Windows.Forms.MenuItem();
            this.menuItemFindSimilarProducts = new System.Windows.Forms.MenuItem();
            this.menuItemViewLargeImage = new System.Windows.Forms.MenuItem();
            this.menuItemSeparatorOne = new System.Windows.Forms.MenuItem();
            this.menuItemSearchResults = new System.Windows.Forms.MenuItem();
            this.menuItemSeparatorTwo = new System.Windows.Forms.MenuItem();
            this.menuItemNewSearch = new System.Windows.Forms.MenuItem();
            this.menuItemCart = new System.Windows.Forms.MenuItem();
            this.menuItemExit = new System.Windows.Forms.MenuItem();
            this.pictureBoxSmallImage = new System.Windows.Forms.PictureBox();
            this.labelRatingHeader = new System.Windows.Forms.Label();
            this.labelListPriceHeader = new System.Windows.Forms.Label();
            this.labelPriceHeader = new System.Windows.Forms.Label();
            this.labelListPrice = new System.Windows.Forms.Label();
            this.labelPrice = new System.Windows.Forms.Label();
            this.labelItemTitle = new System.Windows.Forms.Label();
            this.pictureBoxFirst = new System.Windows.Forms.PictureBox();
            this.pictureBoxSecond = new System.Windows.Forms.PictureBox();
            this.pictureBoxThird = new System.Windows.Forms.PictureBox();
            this.pictureBoxFourth = new System.Windows.Forms.PictureBox();
            this.pictureBoxFifth = new System.Windows.Forms.PictureBox();
            this.labelAvailability = new System.Windows.Forms.Label();
            this.labelInfoFieldNameFirst = new System.Windows.Forms.Label();
            this.labelInfoFieldNameSecond = new System.Windows.Forms.Label();
            this.labelInfoFieldValueFirst = new System.Windows.Forms.Label();
            this.labelInfoFieldValueSecond = new System.Windows.Forms.Label();
            this.panelTop = new System.Windows.Forms.Panel();
            this.labelTop = new System.Windows.Forms.Label();
            this.panelBottom = new System.Windows.Forms.Panel();
            this.panelContainer = new System.Windows.Forms.Panel();
            this.panelRuler = new System.Windows.Forms.Panel();
            this.panelMiddle = new System.Windows.Forms.Panel();
            this.vScrollBar = new System.Windows.Forms.VScrollBar();
            // 
            // mainMenuViewDetails
            // 
            this.mainMenuViewDetails.MenuItems.Add(this.menuAddToCart);
            this.mainMenuViewDetails.MenuItems.Add(this.menuItemMenu);
            // 
            // menuAddToCart
            // 
            this.menuAddToCart.Text = "Add to Cart";
            this.menuAddToCart.Click += new System.EventHandler(this.AddToCart_Click);
            // 
            // menuItemMenu
            // 
            this.menuItemMenu.MenuItems.Add(this.menuItemReadReviews);
            this.menuItemMenu.MenuItems.Add(this.menuItemBuyNow);
            this.menuItemMenu.MenuItems.Add(this.menuItemFindSimilarProducts);
            this.menuItemMenu.MenuItems.Add(this.menuItemViewLargeImage);
            this.menuItemMenu.MenuItems.Add(this.menuItemSeparatorOne);
            this.menuItemMenu.MenuItems.Add(this.menuItemSearchResults);
            this.menuItemMenu.MenuItems.Add(this.menuItemSeparatorTwo);
            this.menuItemMenu.MenuItems.Add(this.menuItemNewSearch);
            this.menuItemMenu.MenuItems.Add(this.menuItemCart);
            this.menuItemMenu.MenuItems.Add(this.menuItemExit);
            this.menuItemMenu.Text = "Menu";
            // 
            // menuItemReadReviews
            // 
            this.menuItemReadReviews.Text = "Read Reviews ";
            this.menuItemReadReviews.Click += new System.EventHandler(this.ReadReview_Click);
            // 
            // menuItemBuyNow
            // 
            this.menuItemBuyNow.Text = "Buy Product Now";
            this.menuItemBuyNow.Click += new System.EventHandler(this.MenuItemBuyNow_Click);
            // 
            // menuItemFindSimilarProducts
            // 
            this.menuItemFindSimilarProducts.Text = "Find Similar Products";
            this.menuItemFindSimilarProducts.Click += new System.EventHandler(this.FindSimilarProducts_Click);
            // 
            // menuItemViewLargeImage
            // 
            this.menuItemViewLargeImage.Text = "View Large Image";
            this.menuItemViewLargeImage.Click += new System.EventHandler(this.ViewLargeImage_Click);
            // 
            // menuItemSeparatorOne
            // 
            this.menuItemSeparatorOne.Text = "-";
            // 
            // menuItemSearchResults
            // 
            this.menuItemSearchResults.Text = "Search Results";
            this.menuItemSearchResults.Click += new System.EventHandler(this.MenuItemSearchResults_Click);
            // 
            // menuItemSeparatorTwo
            // 
            this.menuItemSeparatorTwo.Text = "-";
            // 
            // menuItemNewSearch
            // 
            this.menuItemNewSearch.Text = "New Search ";
            this.menuItemNewSearch.Click += new System.EventHandler(this.NewSearch_Click);
            // 
            // menuItemCart
            // 
            this.menuItemCart.Text = "Cart";
            this.menuItemCart.Click += new System.EventHandler(this.Cart_Click);
            // 
            // menuItemExit
            // 
            this.menuItemExit.Text = "Exit";
            this.menuItemExit.Click += new System.EventHandler(this.Exit_Click);
            // 
            // pictureBoxSmallImage
            // 
            this.pictureBoxSmallImage.Image = ((System.Drawing.Image)(resources.GetObject("pictureBoxSmallImage.Image")));
            this.pictureBoxSmallImage.Location = new System.Drawing.Point(0, 4);
            this.pictureBoxSmallImage.Size = new System.Drawing.Size(64, 68);
            this.pictureBoxSmallImage.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage;
            // 
            // labelRatingHeader
            // 
            this.labelRatingHeader.Font = new System.Drawing.Font("Nina", 8F, System.Drawing.FontStyle.Bold);
            this.labelRatingHeader.ForeColor = System.Drawing.Color.FromArgb(((System.Byte)(153)), ((System.Byte)(0)), ((System.Byte)(0)));
            this.labelRatingHeader.Location = new System.Drawing.Point(64, 7);
            this.labelRatingHeader.Size = new System.Drawing.Size(40, 16);
            this.labelRatingHeader.Text = "Rating:";
            this.labelRatingHeader.TextAlign = System.Drawing.ContentAlignment.TopRight;
            // 
            // labelListPriceHeader
            // 
            this.labelListPriceHeader.Font = new System.Drawing.Font("Nina", 8F, System.Drawing.FontStyle.Bold);
            this.labelListPriceHeader.ForeColor = System.Drawing.Color.FromArgb(((System.Byte)(153)), ((System.Byte)(0)), ((System.Byte)(0)));
            this.labelListPriceHeader.Location = new System.Drawing.Point(78, 26);
            this.labelListPriceHeader.Size = new System.Drawing.Size(26, 16);
            this.labelListPriceHeader.Text = "List:";
            this.labelListPriceHeader.TextAlign = System.Drawing.ContentAlignment.TopRight;
            // 
            // labelPriceHeader
            // 
            this.labelPriceHeader.Font = new System.Drawing.Font("Nina", 8F, System.Drawing.FontStyle.Bold);
            this.labelPriceHeader.ForeColor = System.Drawing.Color.FromArgb(((System.Byte)(153)), ((System.Byte)(0)), ((System.Byte)(0)));
            this.labelPriceHeader.Location = new System.Drawing.Point(70, 46);
            this.labelPriceHeader.Size = new System.Drawing.Size(34, 16);
            this.labelPriceHeader.Text = "Price:";
            this.labelPriceHeader.TextAlign = System.Drawing.ContentAlignment.TopRight;
            // 
            // labelListPrice
            // 
            this.labelListPrice.Font = new System.Drawing.Font("Nina", 8F, System.Drawing.FontStyle.Bold);
            this.labelListPrice.Location = new System.Drawing.Point(104, 26);
            this.labelListPrice.Size = new System.Drawing.Size(64, 16);
            // 
            // labelPrice
            // 
            this.labelPrice.Font = new System.Drawing.Font("Nina", 8F, System.Drawing.FontStyle.Bold);
            this.labelPrice.ForeColor = System.Drawing.Color.Red;
            this.labelPrice.Location = new System.Drawing.Point(104, 46);
            this.labelPrice.Size = new System.Drawing.Size(64, 16);
            // 
            // labelItemTitle
            // 
            this.labelItemTitle.Font = new System.Drawing.Font("Nina", 9F, System.Drawing.FontStyle.Bold);
            this.labelItemTitle.ForeColor = System.Drawing.Color.FromArgb(((System.Byte)(153)), ((System.Byte)(0)), ((System.Byte)(0)));
            this.labelItemTitle.Location = new System.Drawing.Point(0, 24);
            this.labelItemTitle.Size = new System.Drawing.Size(172, 18);
            // 
            // pictureBoxFirst
            // 
            this.pictureBoxFirst.Image = ((System.Drawing.Image)(resources.GetObject("pictureBoxFirst.Image")));
            this.pictureBoxFirst.Location = new System.Drawing.Point(106, 8);
            this.pictureBoxFirst.Size = new System.Drawing.Size(11, 12);
            // 
            // pictureBoxSecond
            // 
            this.pictureBoxSecond.Image = ((System.Drawing.Image)(resources.GetObject("pictureBoxSecond.Image")));
            this.pictureBoxSecond.Location = new System.Drawing.Point(118, 8);
            this.pictureBoxSecond.Size = new System.Drawing.Size(11, 12);
            // 
            // pictureBoxThird
            // 
            this.pictureBoxThird.Image = ((System.Drawing.Image)(resources.GetObject("pictureBoxThird.Image")));
            this.pictureBoxThird.Location = new System.Drawing.Point(130, 8);
            this.pictureBoxThird.Size = new System.Drawing.Size(11, 12);
            // 
            // pictureBoxFourth
            // 
            this.pictureBoxFourth.Image = ((System.Drawing.Image)(resources.GetObject("pictureBoxFourth.Image")));
            this.pictureBoxFourth.Location = new System.Drawing.Point(142, 8);
            this.pictureBoxFourth.Size = new System.Drawing.Size(11, 12);
            // 
            // pictureBoxFifth
            // 
            this.pictureBoxFifth.Image = ((System.Drawing.Image)(resources.GetObject("pictureBoxFifth.Image")));
            this.pictureBoxFifth.Location = new System.Drawing.Point(154, 8);
            this.pictureBoxFifth.Size = new System.Drawing.Size(11, 12);
            // 
            // labelAvailability
            // 
            this.labelAvailability.Font = new System.Drawing.Font("Nina", 8F, System.Drawing.FontStyle.Bold);
            this.labelAvailability.ForeColor = System.Drawing.Color.FromArgb(((System.Byte)(0)), ((System.Byte)(0)), ((System.Byte)(0)));
            this.labelAvailability.Location = new System.Drawing.Point(0, 114);
            this.labelAvailability.Size = new System.Drawing.Size(176, 18);
            // 
            // labelInfoFieldNameFirst
            // 
            this.labelInfoFieldNameFirst.Font = new System.Drawing.Font("Nina", 8F, System.Drawing.FontStyle.Bold);
            this.labelInfoFieldNameFirst.ForeColor = System.Drawing.Color.FromArgb(((System.Byte)(153)), ((System.Byte)(0)), ((System.Byte)(0)));
            this.labelInfoFieldNameFirst.Location = new System.Drawing.Point(2, 2);
            this.labelInfoFieldNameFirst.Size = new System.Drawing.Size(64, 13);
            // 
            // labelInfoFieldNameSecond
            // 
            this.labelInfoFieldNameSecond.Font = new System.Drawing.Font("Nina", 8F, System.Drawing.FontStyle.Bold);
            this.labelInfoFieldNameSecond.ForeColor = System.Drawing.Color.FromArgb(((System.Byte)(153)), ((System.Byte)(0)), ((System.Byte)(0)));
            this.labelInfoFieldNameSecond.Location = new System.Drawing.Point(2, 22);
            this.labelInfoFieldNameSecond.Size = new System.Drawing.Size(64, 13);
            // 
            // labelInfoFieldValueFirst
            // 
            this.labelInfoFieldValueFirst.Font = new System.Drawing.Font("Nina", 8F, System.Drawing.FontStyle.Bold);
            this.labelInfoFieldValueFirst.Location = new System.Drawing.Point(66, 2);
            this.labelInfoFieldValueFirst.Size = new System.Drawing.Size(108, 20);
            // 
            // labelInfoFieldValueSecond
            // 
            this.labelInfoFieldValueSecond.Font = new System.Drawing.Font("Nina", 8F, System.Drawing.FontStyle.Bold);
            this.labelInfoFieldValueSecond.Location = new System.Drawing.Point(66, 22);
            this.labelInfoFieldValueSecond.Size = new System.Drawing.Size(108, 20);
            // 
            // panelTop
            // 
            this.panelTop.BackColor = System.Drawing.Color.FromArgb(((System.Byte)(255)), ((System.Byte)(204)), ((System.Byte)(0)));
            this.panelTop.Controls.Add(this.labelTop);
            this.panelTop.Size = new System.Drawing.Size(176, 22);
            // 
            // labelTop
            // 
            this.labelTop.Font = new System.Drawing.Font("Nina", 9F, System.Drawing.FontStyle.Bold);
            this.labelTop.Location = new System.Drawing.Point(6, 4);
            this.labelTop.Size = new System.Drawing.Size(176, 15);
            this.labelTop.Text = "Product Details";
            // 
            // panelBottom
            // 
            this.panelBottom.BackColor = System.Drawing.Color.FromArgb(((System.Byte)(254)), ((System.Byte)(246)), ((System.Byte)(216)));
            this.panelBottom.Controls.Add(this.labelInfoFieldNameFirst);
            this.panelBottom.Controls.Add(this.labelInfoFieldValueFirst);
            this.panelBottom.Controls.Add(this.labelInfoFieldNameSecond);
            this.panelBottom.Controls.Add(this.labelInfoFieldValueSecond);
            this.panelBottom.Location = new System.Drawing.Point(0, 134);
            this.panelBottom.Size = new System.Drawing.Size(176, 40);
            // 
            // panelContainer
            // 
            this.panelContainer.Controls.Add(panelRuler);
            this.panelContainer.Controls.Add(this.panelTop);
            this.panelContainer.Controls.Add(this.labelItemTitle);
            this.panelContainer.Controls.Add(this.labelAvailability);
            this.panelContainer.Controls.Add(this.panelBottom);
            this.panelContainer.Controls.Add(this.panelMiddle);
            this.panelContainer.Size = new System.Drawing.Size(176, 176);
            // 
            // panelRuler
            // 
            this.panelRuler.BackColor = System.Drawing.Color.Black;
            this.panelRuler.Location = new System.Drawing.Point(0, 22);
            this.panelRuler.Size = new System.Drawing.Size(176, 1);
            // 
            // panelMiddle
            // 
            this.panelMiddle.BackColor = System.Drawing.Color.White;
            this.panelMiddle.Controls.Add(this.pictureBoxFourth);
            this.panelMiddle.Controls.Add(this.pictureBoxFifth);
            this.panelMiddle.Controls.Add(this.pictureBoxSmallImage);
            this.panelMiddle.Controls.Add(this.labelRatingHeader);
            this.panelMiddle.Controls.Add(this.labelListPriceHeader);
            this.panelMiddle.Controls.Add(this.labelPriceHeader);
            this.panelMiddle.Controls.Add(this.labelListPrice);
            this.panelMiddle.Controls.Add(this.labelPrice);
            this.panelMiddle.Controls.Add(this.pictureBoxFirst);
            this.panelMiddle.Controls.Add(this.pictureBoxSecond);
            this.panelMiddle.Controls.Add(this.pictureBoxThird);
            this.panelMiddle.Location = new System.Drawing.Point(0, 42);
            this.panelMiddle.Size = new System.Drawing.Size(176, 72);
            // 
            // vScrollBar
            // 
            this.vScrollBar.Location = new System.Drawing.Point(170, 0);
            this.vScrollBar.Maximum = 10;
            this.vScrollBar.Size = new System.Drawing.Size(6, 181);
            this.vScrollBar.SmallChange = 10;
            this.vScrollBar.ValueChanged += new System.EventHandler(this.VScrollBarItemDetails_ValueChanged);
            // 
            // ItemDetails
            // 
            this.BackColor = System.Drawing.Color.FromArgb(((System.Byte)(254)), ((System.Byte)(246)), ((System.Byte)(216)));
            this.ClientSize = new System.Drawing.Size(170, 172);
            this.Controls.Add(this.panelContainer);
            this.Controls.Add(this.vScrollBar);
            this.Location = new System.Drawing.Point(2, 0);
            this.Menu = this.mainMenuViewDetails;
            this.Text = "ShopEdge";
            this.KeyDown += new System.Windows.Forms.KeyEventHandler(this.ItemDetails_KeyDown);
            this.GotFocus += new System.EventHandler(this.ItemDetails_GotFocus);
            this.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.ItemDetails_KeyPress);
            this.Load += new System.EventHandler(this.ItemDetails_Load);
        }

		#endregion

		/// <summary>
		/// With a small image URL, starts DisplayImage on its own thread and pumps pending
		/// messages; without one, puts the picture box back to its designer geometry of 64 by 68 at
		/// (0, 4), centred. View Large Image is enabled only when a large image URL exists.
		/// </summary>
		private void HandleEmptyItems()
		{
			if(smallImageUrl != null)
            {
                Thread displayImage = new Thread(new ThreadStart(DisplayImage));
                displayImage.Start();
                ApplicationEx.DoEvents();
            }
            else
            {
                pictureBoxSmallImage.SizeMode = PictureBoxSizeMode.CenterImage;
                pictureBoxSmallImage.Size = new Size(64, 68);
                pictureBoxSmallImage.Location = new Point(0, 4);
            }
			
			menuItemViewLargeImage.Enabled = (largeImageUrl == null ? false : true);
		}

		/// <summary>
		/// Parameterless form so it can serve as the ThreadStart in BuildPage.
		/// </summary>
		private void GetItemDetails()
		{
			GetItemDetails(false);
		}

		/// <summary>
		/// Runs on the worker thread started by BuildPage. Builds a one-field query on the product
		/// id, clears the abort flag, wires the data and error callbacks and executes; results
		/// arrive through BuildUI, ItemDetails_OnWebException or ItemDetails_OnException. The flag
		/// is reset before ExecuteQuery so that a result from this query is not dropped because of
		/// an earlier abort.
		/// </summary>
		private void GetItemDetails(bool isSimilarItemsSearch)
		{
			try
			{
				query = new Query();
				query.SearchSimilarItems = isSimilarItemsSearch;
				SearchFieldList searchFieldList = new SearchFieldList();
				searchFieldList.Add(new MelvoVio.ShopEdge.OM.SearchField("ASIN", "ASIN", amazonProductId, true));
				lock(isAborted)
				{
					isAborted = "false";
				}
				query.DataAvailable += new Query.DataAvailableEventHandler(BuildUI);
				query.OnWebException += new Query.WebExceptionEventHandler(ItemDetails_OnWebException);
				query.OnException += new Query.ExceptionEventHandler(ItemDetails_OnException);
				query.SearchFieldList = searchFieldList;
				query.ExecuteQuery();
			}
			catch(Exception)
			{
				MessageBox.Show(Config.OperationErrorMessage, Config.ApplicationName);
			}
		}

		/// <summary>
		/// Runs on the UI thread through Invoke from BuildUI and fills every field from the first
		/// result item, then lays the form out again and hides the progress panel. The string "NA"
		/// marks an unknown price throughout.
		/// </summary>
		private void PopulateDisplayFields(object sender, EventArgs e)
		{
			smallImageUrl = searchResult.ResultItems[0].ImageURLSmall;
			largeImageUrl = searchResult.ResultItems[0].ImageURLLarge;
			title = searchResult.ResultItems[0].Title;
			HandleEmptyItems();
            ResultItem resultItem = searchResult.ResultItems[0];
			if(resultItem != null)
			{
                // Display the star image
                decimal averageRating = resultItem.AverageRating;
				DisplayAllStars(averageRating);
				labelItemTitle.Text = resultItem.Title;

				// Display the list and sell price
				itemPrice = resultItem.Price;
				
				// Check if we can have the option of adding this to the cart, if we have a sell price for the item,
				// we know someone else might be selling it which in turn gives us the option to sell it
				if(resultItem.Price.Equals("NA"))
				{
					menuAddToCart.Enabled = false;
					menuItemBuyNow.Enabled = false;
				}
				else
				{
					menuAddToCart.Enabled = true;
					menuItemBuyNow.Enabled = true;
				}
				
				// When neither list nor sell price is known, the price row is hidden and the list
				// row shows the lowest new price under a wider "Lowest:" header moved left to 64,
				// so its right edge sits at 106. The else branch puts the "List:" header back at
				// 78 with width 26, so a later item with prices on this reused form gets the
				// normal layout again.
				if((resultItem.ListPrice.Equals("NA")) && (resultItem.Price.Equals("NA")))
				{
					labelPrice.Visible = false;
					labelPriceHeader.Visible = false;

					labelListPrice.Text = resultItem.LowestNewPrice;
					labelListPrice.Font = new Font("Nina", 8, FontStyle.Bold);
					labelListPriceHeader.Text = "Lowest:";
					labelListPriceHeader.Left = 64;
					labelListPriceHeader.Width = 42;
				}
				else
				{
					labelPrice.Visible = true;
					labelPriceHeader.Visible = true;

					labelPrice.Text = resultItem.Price;
					labelListPrice.Text = resultItem.ListPrice;
					
					labelListPriceHeader.Text = "List:";
					labelListPriceHeader.Left = 78;
					labelListPriceHeader.Width = 26;
					// The list price is struck through only when it differs from the sell price
					// and both are known, for example List $20.00 against Price $15.00; equal
					// texts or any "NA" keep plain bold.
					if((labelListPrice.Text.Equals(labelPrice.Text)) || (labelPrice.Text.Equals("NA")) || (labelListPrice.Text.Equals("NA")))
					{
						labelListPrice.Font = new Font("Nina", 8, FontStyle.Bold);
					}
					else
					{
						labelListPrice.Font = new Font("Nina", 8, FontStyle.Bold | FontStyle.Strikeout);
					}
				}
				
				// Display the item availability
				labelAvailability.Text = resultItem.Availability;

				// Display the fieldName and fieldValues from the infoField list
				if(resultItem.InfoFieldList.Count > 0)
				{
					panelBottom.Visible = true;
					
					InfoField infoField = resultItem.InfoFieldList[0];
					if(infoField != null)
					{
						labelInfoFieldNameFirst.Text = infoField.DisplayName;
						// A null value is shown as "NA", matching the price convention.
						labelInfoFieldValueFirst.Text = (infoField.KeyValue != null) ? infoField.KeyValue : "NA";
					}
					
					// The second field is read only when the list has at least two entries.
					infoField = resultItem.InfoFieldList.Count > 1 ? resultItem.InfoFieldList[1] : null;
					if(infoField != null)
					{
						labelInfoFieldNameSecond.Text = infoField.DisplayName;
						labelInfoFieldValueSecond.Text = (infoField.KeyValue != null) ? infoField.KeyValue : "NA";
					}						
				}
				else
				{
					panelBottom.Visible = false;
				}
			}

			// Layout must follow the filling of the labels, because every height is computed from
			// the label text.
			ResizeControls();
            HideProgressBar();
        }

		private void ResizeControls()
		{
			
			// Item title
			TextWrapper textWrapper = TextWrapper.InitializeWrapperNina9Bold();
			TextWrapper textWrapperForBoldText = TextWrapper.InitializeWrapperNina8Bold();
			float txtFontSize = labelItemTitle.Font.Size;
			float txtFontSizeForDets = labelAvailability.Font.Size;
			float txtFontSizeForInf = labelInfoFieldNameFirst.Font.Size;
			textWrapper.Width = labelItemTitle.Width;
			int numLines = textWrapper.GetNumberOfLines(labelItemTitle.Text);
			labelItemTitle.Height = Convert.ToInt32((numLines * (txtFontSize + 5f)));

			// List Price
			textWrapperForBoldText.Width = labelListPrice.Width + 5;
			labelListPrice.Height = Convert.ToInt32(textWrapperForBoldText.GetNumberOfLines(labelListPrice.Text)
				* (labelListPrice.Font.Size + 5f)) + 5;
			// The price row is placed right under the list row, however many lines the list price
			// wraps to.
			labelPrice.Top = labelListPrice.Top + labelListPrice.Height;
			labelPriceHeader.Top = labelPrice.Top;

			// Price
			textWrapperForBoldText.Width = labelPrice.Width + 5;
			labelPrice.Height = Convert.ToInt32(textWrapperForBoldText.GetNumberOfLines(labelPrice.Text)
				* (labelPrice.Font.Size + 5f)) + 5;
			
			// Compares the picture box height with the bottom of the price label, then uses either
			// that bottom or the picture box bottom (its Top plus Height) as the middle panel
			// height.
			if(pictureBoxSmallImage.Height < (labelPrice.Top + labelPrice.Height))
			{
				panelMiddle.Height = labelPrice.Top + labelPrice.Height;
			}
			else
			{
				panelMiddle.Height = pictureBoxSmallImage.Top + pictureBoxSmallImage.Height;
			}
			panelMiddle.Top = labelItemTitle.Top + labelItemTitle.Height;

			//Availability
			textWrapperForBoldText.Width = labelAvailability.Width;
			labelAvailability.Height = Convert.ToInt32(textWrapperForBoldText.GetNumberOfLines(labelAvailability.Text)
                * (txtFontSizeForDets + 5f)) + 5;
            // Availability starts right below the middle panel, whose top itself follows the
            // title.
            labelAvailability.Top = panelMiddle.Top + panelMiddle.Height;
			
			// InfoFieldFirst
			textWrapperForBoldText.Width = labelInfoFieldValueFirst.Width;
            labelInfoFieldValueFirst.Height = Convert.ToInt32(textWrapperForBoldText.GetNumberOfLines(labelInfoFieldValueFirst.Text)
                * (txtFontSizeForInf + 5f));
			
			// InfoFieldSecond
            labelInfoFieldNameSecond.Top = labelInfoFieldValueFirst.Top + labelInfoFieldValueFirst.Height;
            labelInfoFieldValueSecond.Top = labelInfoFieldValueFirst.Top + labelInfoFieldValueFirst.Height;
			textWrapperForBoldText.Width = labelInfoFieldValueSecond.Width;
            labelInfoFieldValueSecond.Height = Convert.ToInt32(textWrapperForBoldText.GetNumberOfLines(labelInfoFieldValueSecond.Text)
                * (txtFontSizeForInf + 5f));

            // The bottom panel fits both value labels plus 5 pixels, and it is counted in the
            // container height even when it is hidden.
            panelBottom.Height = labelInfoFieldValueFirst.Height + labelInfoFieldValueSecond.Height + 5;
            panelBottom.Top = labelAvailability.Top + labelAvailability.Height;
            
            panelContainer.Height = panelBottom.Top + panelBottom.Height;

            // Configure the vertical scrollbar
            vScrollBar.Minimum = 0;
            // Setting Value to 0 before the range changes returns a scrolled container to the top
            // through VScrollBarItemDetails_ValueChanged.
            vScrollBar.Value = 0;

            // The scroll range is the overflow plus one step: a 250-pixel container in a 172-pixel
            // client area gives Maximum 250 - 172 + 10 = 88. Without overflow the bar is hidden
            // with Maximum 0.
            if(panelContainer.Height > base.ClientSize.Height)
            {
                vScrollBar.Maximum = panelContainer.Height - base.ClientSize.Height + verticalIncrement;
                vScrollBar.Visible = true;
                vScrollBar.BringToFront();
            }
            else
            {
                vScrollBar.Maximum = 0;
                vScrollBar.Visible = false;
                vScrollBar.SendToBack();
            }
		}

		/// <summary>
		/// Each star lights once the rating reaches its position minus one half: 3.4 lights three
		/// stars, 3.5 lights four, 0.4 or less lights none and 4.5 or more lights all five.
		/// </summary>
		private void DisplayAllStars(decimal averageRating)
		{
			pictureBoxFirst.Image = (averageRating < 0.5M) ?  starOff : starOn;
			pictureBoxSecond.Image = (averageRating < 1.5M) ? starOff : starOn;
			pictureBoxThird.Image = (averageRating < 2.5M) ? starOff : starOn;
			pictureBoxFourth.Image = (averageRating < 3.5M) ? starOff : starOn;
			pictureBoxFifth.Image = (averageRating < 4.5M) ? starOff : starOn;
		}

		/// <summary>
		/// Runs on its own thread, started from HandleEmptyItems; the picture is shown through
		/// Invoke. Any failure is swallowed, which leaves the placeholder or the previous geometry
		/// in place.
		/// </summary>
		private void DisplayImage()
		{
            // Display the image on the picture box
            HttpWebResponse httpWebResponse = null;
			try
			{
                // Reads the URL that PopulateDisplayFields stored before HandleEmptyItems started
                // this thread.
                HttpWebRequest httpWebRequest = (HttpWebRequest)WebRequest.Create(smallImageUrl);
                httpWebResponse = (HttpWebResponse)httpWebRequest.GetResponse();

                if (httpWebResponse.StatusCode == HttpStatusCode.OK)
                {
                    // Get the size of the window and use that to figure out the scale factor
                    int windowWidth = 64;
                    int windowHeight = 68;

                    Bitmap image = new System.Drawing.Bitmap(httpWebResponse.GetResponseStream());
                    // The picture box and the layout belong to the UI thread, so they are changed there.
                    Invoke(new EventHandler(delegate(object sender, EventArgs e)
                    {
                    pictureBoxSmallImage.Image = image;

                    // Get the scale factor
                    double imageAspectRatio = (double)image.Width / (double)image.Height;
                    double windowAspectRatio = (double)windowWidth / (double)windowHeight;

                    // An image wider in shape than the area is fitted to the width and centred
                    // vertically: 120 by 90 (ratio 1.33 against 0.94) becomes 64 by 48 at top 34 -
                    // 24 + 4 = 14. Otherwise it is fitted to the height: 60 by 120 becomes 34 wide
                    // at left 32 - 17 = 15. The added 4 keeps the designer's top offset.
                    if (imageAspectRatio > windowAspectRatio)
                    {
                        // Scale w.r.t width
                        pictureBoxSmallImage.Width = windowWidth;
                        pictureBoxSmallImage.Height = (int)(windowWidth / imageAspectRatio);
                        pictureBoxSmallImage.Location = new Point(0, (windowHeight / 2) - (pictureBoxSmallImage.Height / 2) + 4);
                    }
                    else
                    {
                        // Scale w.r.t height
                        pictureBoxSmallImage.Height = windowHeight;
                        pictureBoxSmallImage.Width = (int)(windowHeight * imageAspectRatio);
                        pictureBoxSmallImage.Location = new Point((windowWidth / 2) - (pictureBoxSmallImage.Width / 2), 4);
                    }

                    // Stretching is used because the box now has the same shape as the image, so
                    // the picture fills it without distortion.
                    pictureBoxSmallImage.SizeMode = PictureBoxSizeMode.StretchImage;
                    // The middle panel is laid out again around the new picture box size.
                    ResizeControls();
                    }));
                }
			}
			catch(Exception)
			{}
			finally
			{
                // Closed on every path, a picture that fails included, so the connection is freed.
                if (httpWebResponse != null)
                {
                    httpWebResponse.Close();
                }
			}
		}

        /// <summary>
        /// Runs on the UI thread through Invoke from BuildUI, before the fields are filled. A
        /// missing Review or result raises NullReferenceException, which shows "(0)" and
        /// disables the menu entry.
        /// </summary>
        private void BuildMenu()
        {
            try
            {
                int numReviews = searchResult.ResultItems[0].Review.TotalCustomerReviews;
                menuItemReadReviews.Text = "Read Reviews (" + numReviews.ToString() + ")";
                menuItemReadReviews.Enabled = true;
            }
            catch (NullReferenceException)
            {
                menuItemReadReviews.Text = "Read Reviews (0)";
                menuItemReadReviews.Enabled = false;
            }
        }

		/// <summary>
		/// Query callback for data; all control work is sent to the UI thread with Invoke. It
		/// detaches itself first so each query delivers at most one result here. A set abort flag
		/// drops the result, and a null result stores the error text and runs AbortDataLoad on the
		/// UI thread.
		/// </summary>
		private void BuildUI(SearchResult searchResult)
		{
			query.DataAvailable -= new Query.DataAvailableEventHandler(BuildUI);
			lock(isAborted)
			{
				if(isAborted.Equals("true"))
				{
					return;
				}
			}

            WindowManager.Windows.WhereFrom = WhereFrom.None;
			if (searchResult == null)
			{
				statusMessage = Config.OperationErrorMessage;
				Invoke(new EventHandler(AbortDataLoad));
				return;
			}

			this.searchResult = searchResult;

            // Fill in the review count on the UI thread, which owns the menu.
            Invoke(new ThreadStart(BuildMenu));
           
            // Invoke waits until the delegate has run, so BuildMenu finishes before
            // PopulateDisplayFields starts.
            Invoke(new EventHandler(PopulateDisplayFields));
		}

		/// <summary>
		/// Marks the load aborted, stops the query on a separate thread so the caller does not wait
		/// for it, shows and clears any pending status message, and returns to backPage unless that
		/// is None. The form is hidden first only when the title label is still empty, that is when
		/// nothing had been shown yet. Hiding the progress panel at the end restores the soft keys.
		/// </summary>
		private void AbortDataLoad()
		{
			lock(isAborted)
			{
				isAborted = "true";
			}
			Thread abortThread = new Thread(new ThreadStart(query.AbortQuery));
			abortThread.Start();
			if (statusMessage.Length != 0)
			{
				MessageBox.Show(statusMessage, Config.ApplicationName);
				statusMessage = string.Empty;
			}
			if (backPage != WhereFrom.None)
			{
				if(labelItemTitle.Text.Equals(string.Empty))
				{
					Hide();
				}
				Windows.ShowWindow(backPage.ToString(), WhereFrom.ItemDetails);
			}
            HideProgressBar();
		}

		/// <summary>
		/// EventHandler form so the abort can be passed to Invoke from the query callbacks.
		/// </summary>
		private void AbortDataLoad(object sender, System.EventArgs e)
		{
			AbortDataLoad();
		}

		/// <summary>
		/// Shows the existing SearchResults window, or creates one when none exists.
		/// </summary>
		private void GotoSearchResultPage()
		{
			if (Windows.DoesWindowExist("SearchResults"))
			{
				Windows.ShowWindow("SearchResults", WhereFrom.ItemDetails);
			}
			else
			{
				Windows.NewWindow(new SearchResults(WhereFrom.ItemDetails));
			}
		}	
		
		/// <summary>
		/// Turns the left soft key into "Cancel" and disables Menu; PreFilterMessage,
		/// AddToCart_Click and ItemDetails_KeyPress test that Cancel text to tell that a load is
		/// running. The panel also shows a fact from Factoids, and DoEvents lets it paint before
		/// the worker starts.
		/// </summary>
		private void ShowProgressBar()
		{
			progressBarPanel.Visible = true;
			progressBarPanel.BringToFront();
            menuAddToCart.Enabled = true;
            menuAddToCart.Text = "Cancel";
            menuItemMenu.Enabled = false;
            progressBarPanel.Start();
            Factoid fact = Factoids.GetFact();
            progressBarPanel.MessageTitle = fact.Title;
            progressBarPanel.MessageBody = fact.Fact;
			ApplicationEx.DoEvents();
		}

		/// <summary>
		/// Undoes ShowProgressBar: the soft key reads "Add to Cart" again and is enabled only when
		/// the stored price differs from "NA".
		/// </summary>
		private void HideProgressBar(Object sender, System.EventArgs e)
		{
			progressBarPanel.Stop();
			progressBarPanel.SendToBack();
			progressBarPanel.Visible = false;
            menuAddToCart.Text = "Add to Cart";
            menuItemMenu.Enabled = true;
            if (itemPrice.Equals("NA"))
            {
                menuAddToCart.Enabled = false;
            }
            else
            {
                menuAddToCart.Enabled = true;
            }
            ApplicationEx.DoEvents();
		}

		private void HideProgressBar()
		{
			HideProgressBar(null, null);
		}

		/// <summary>
		/// Hands the first result item to the cart: an existing cart window gets the item and back
		/// page set before it is shown and rebuilt, otherwise a new one is built with the item.
		/// </summary>
		private void GoToShoppingCart()
		{
			if (Windows.DoesWindowExist("ShoppingCart"))
			{
				((ShoppingCart)Windows.GetWindow("ShoppingCart")).ResultItemToBeAdded = searchResult.ResultItems[0];
				((ShoppingCart)Windows.GetWindow("ShoppingCart")).BackPage = WhereFrom.ItemDetails;
				Windows.ShowWindow("ShoppingCart", WhereFrom.ItemDetails);
				((ShoppingCart)Windows.GetWindow("ShoppingCart")).BuildPage();
			}
			else
			{
				Windows.NewWindow(new ShoppingCart(searchResult.ResultItems[0], WhereFrom.ItemDetails), WhereFrom.ItemDetails);
			}
		}

		#region Menu Item Event Handlers

		/// <summary>
		/// Preferences are saved before exit; if saving throws, the catch swallows it and the exit
		/// is not reached.
		/// </summary>
		private void Exit_Click(object sender, System.EventArgs e)
		{
			try
			{
				ApplicationEx.DoEvents();
				Initializer.SavePreferencesToFile();
				ApplicationEx.Exit();
			}
			catch (Exception)
			{}
		}

		/// <summary>
		/// In loading mode the key acts as Cancel: the panel stops, pending messages run, the
		/// thumbnail state is settled and the query is aborted. Otherwise the item goes to the
		/// cart.
		/// </summary>
		private void AddToCart_Click(object sender, System.EventArgs e)
		{
			try
			{
				if(((MenuItem)sender).Text.Equals("Cancel"))
				{
					progressBarPanel.Stop();
					Application.DoEvents();
					HandleEmptyItems();
					AbortDataLoad();
				}
				else
				{
					GoToShoppingCart();
				}
			}
            catch (Exception)
            {
                MessageBox.Show(Config.OperationErrorMessage, Config.ApplicationName);
            }
		}

		/// <summary>
		/// new Uri throws on an empty or malformed URL, which lands in the catch and shows the
		/// error message; the dialog is disposed after it closes.
		/// </summary>
		private void ViewLargeImage_Click(object sender, System.EventArgs e)
		{
			try
			{
				ItemViewLargeImage itemViewLargeImage = new ItemViewLargeImage(new Uri(largeImageUrl));
				itemViewLargeImage.ShowDialog();
				itemViewLargeImage.Dispose();
			}
			catch (Exception)
			{
				MessageBox.Show(Config.OperationErrorMessage, Config.ApplicationName);
			}
		}

		#endregion


		#region Event Handlers
		/// <summary>
		/// Loading the form starts the first data load.
		/// </summary>
		private void ItemDetails_Load(object sender, System.EventArgs e)
		{
			try
			{
				BuildPage();
			}
			catch (Exception)
			{
				MessageBox.Show(Config.OperationErrorMessage, Config.ApplicationName);
			}
		}

		/// <summary>
		/// An existing review window gets this item and back page and is flagged to reinitialise
		/// before it is shown and rebuilt; otherwise a new one is built with the item.
		/// </summary>
		private void ReadReview_Click(object sender, System.EventArgs e)
		{
			try
			{
				if (Windows.DoesWindowExist("ItemReview"))
				{
					((ItemReview)Windows.GetWindow("ItemReview")).ReviewItem = searchResult.ResultItems[0];
					((ItemReview)Windows.GetWindow("ItemReview")).InitializeValues = true;
					((ItemReview)Windows.GetWindow("ItemReview")).BackPage = WhereFrom.ItemDetails;
					Windows.ShowWindow("ItemReview", WhereFrom.ItemDetails);
					((ItemReview)Windows.GetWindow("ItemReview")).BuildPage();
				}
				else
				{
					Windows.NewWindow(new ItemReview(searchResult.ResultItems[0], WhereFrom.ItemDetails), WhereFrom.ItemDetails);
				}
			}
			catch (Exception)
			{
				MessageBox.Show(Config.OperationErrorMessage, Config.ApplicationName);
			}
		}

        /// <summary>
        /// An existing Search window is reset before it is shown, so it opens empty.
        /// </summary>
        private void NewSearch_Click(object sender, System.EventArgs e)
        {
            try
            {
                if (Windows.DoesWindowExist("Search"))
                {
                    ((Search)Windows.GetWindow("Search")).Reset();
                    Windows.ShowWindow("Search", WhereFrom.ItemDetails);
                }
                else
                {
                    Windows.NewWindow(new Search(WhereFrom.ItemDetails), WhereFrom.ItemDetails);
                }
            }
            catch (Exception)
            {
                MessageBox.Show(Config.OperationErrorMessage, Config.ApplicationName);
            }
        }

		/// <summary>
		/// Opens the cart without adding this item; an existing cart window is rebuilt after it is
		/// shown.
		/// </summary>
		private void Cart_Click(object sender, System.EventArgs e)
		{
			try
			{
				if (Windows.DoesWindowExist("ShoppingCart"))
				{
					((ShoppingCart)Windows.GetWindow("ShoppingCart")).BackPage = WhereFrom.ItemDetails;
					Windows.ShowWindow("ShoppingCart", WhereFrom.ItemDetails);
					((ShoppingCart)Windows.GetWindow("ShoppingCart")).BuildPage();
				}
				else
				{
					Windows.NewWindow(new ShoppingCart(WhereFrom.ItemDetails), WhereFrom.ItemDetails);
				}
			}
			catch (Exception)
			{
				MessageBox.Show(Config.OperationErrorMessage, Config.ApplicationName);
			}
		}

		/// <summary>
		/// Switches only when a SearchResults window exists; otherwise the click does nothing.
		/// </summary>
		private void MenuItemSearchResults_Click(object sender, System.EventArgs e)
		{
			try
			{
				if (Windows.DoesWindowExist("SearchResults"))
				{
					Windows.ShowWindow("SearchResults", WhereFrom.ItemDetails);
				}
			}
			catch (Exception)
			{
				MessageBox.Show(Config.OperationErrorMessage, Config.ApplicationName);
			}
		}

        /// <summary>
        /// Only when a SearchResults window exists: it gets a similar-items query for this product
        /// and rebuilds before it is shown; otherwise the click does nothing.
        /// </summary>
        private void FindSimilarProducts_Click(object sender, System.EventArgs e)
        {
            try
            {
                if (Windows.DoesWindowExist("SearchResults"))
                {
                    ((SearchResults)Windows.GetWindow("SearchResults")).Query = Products.GetSimilarQuery(amazonProductId);
                    ((SearchResults)Windows.GetWindow("SearchResults")).BuildPage();
                    Windows.ShowWindow("SearchResults", WhereFrom.ItemDetails);
                }
            }
            catch (Exception)
            {
                MessageBox.Show(Config.OperationErrorMessage, Config.ApplicationName);
            }
        }

        /// <summary>
        /// Marks every character handled. ESC right after BackKey was set is swallowed once; any
        /// other ESC cancels a running load, or else goes to the search results and creates that
        /// window if needed. Enter goes to the cart only when Add to Cart is enabled and not in
        /// Cancel mode.
        /// </summary>
        private void ItemDetails_KeyPress(object sender, System.Windows.Forms.KeyPressEventArgs e)
        {
            try
            {
                e.Handled = true;
                if (e.KeyChar == '\u001b')
                {
                    if (backKey.Equals(true))
                    {
                        backKey = false; // The ESC key is generated normally by the system from the backKey and we ignore it
                    }
                    else
                    {
                        if (menuAddToCart.Text.Equals("Cancel"))
                        {
                            progressBarPanel.Stop();
                            Application.DoEvents();
                            HandleEmptyItems();
                            AbortDataLoad();
                        }
                        else
                        {
                            if (Windows.DoesWindowExist("SearchResults"))
                            {
                                Windows.ShowWindow("SearchResults", WhereFrom.ItemDetails);
                            }
                            else
                            {
                                Windows.NewWindow(new SearchResults(WhereFrom.ItemDetails), WhereFrom.ItemDetails);
                            }
                        }
                    }
                }

                if (e.KeyChar == '\r')
                {
                    // Check if we are not in search/loading mode
                    if (menuAddToCart.Enabled && !menuAddToCart.Text.Equals("Cancel"))
                    {
                        GoToShoppingCart();
                    }
                }
            }
            catch (Exception)
            {
                MessageBox.Show(Config.OperationErrorMessage, Config.ApplicationName);
            }
        }

        #region Error Handlers
        /// <summary>
        /// Sets the abort flag so a late BuildUI call returns at once, detaches itself so a query
        /// reports at most one web error here, and runs AbortDataLoad on the UI thread, which shows
        /// statusMessage and goes back.
        /// </summary>
        private void ItemDetails_OnWebException(System.Net.WebException webException)
		{
			lock(isAborted)
			{
				isAborted = "true";
			}
			query.OnWebException -= new Query.WebExceptionEventHandler(ItemDetails_OnWebException);
			statusMessage = Config.OperationErrorMessage;
            Invoke(new EventHandler(AbortDataLoad));
		}

		/// <summary>
		/// Same steps as the web error handler, for any other exception raised by the query.
		/// </summary>
		private void ItemDetails_OnException(System.Exception exception)
		{
			lock(isAborted)
			{
				isAborted = "true";
			}
			query.OnException -= new Query.ExceptionEventHandler(ItemDetails_OnException);
			statusMessage = Config.OperationErrorMessage;
			Invoke(new EventHandler(AbortDataLoad));
		}
		#endregion

        private void VScrollBarItemDetails_ValueChanged(object sender, EventArgs e)
        {
            try
            {
                // The container moves up by the scroll value, so Value 30 shows it from its 30th
                // pixel row.
                panelContainer.Top = -vScrollBar.Value;
            }
            catch (Exception)
            {
                MessageBox.Show(Config.OperationErrorMessage, Config.ApplicationName);
            }
        }

        /// <summary>
        /// Down adds one step and stops at Maximum: with Value 80 and Maximum 88, 90 is not below
        /// 88, so Value becomes 88. Up subtracts one step and stops at 0.
        /// </summary>
        private void ItemDetails_KeyDown(object sender, System.Windows.Forms.KeyEventArgs e)
        {
            try
            {
                // Down key
                if (e.KeyCode == System.Windows.Forms.Keys.Down)
                {
                    int testValue = vScrollBar.Value + verticalIncrement;
                    if (testValue < vScrollBar.Maximum)
                    {
                        vScrollBar.Value += verticalIncrement;
                    }
                    else
                    {
                        vScrollBar.Value = vScrollBar.Maximum;
                    }
                }
                else if (e.KeyCode == System.Windows.Forms.Keys.Up)
                {
                    int testValue = vScrollBar.Value - verticalIncrement;
                    if (testValue > 0)
                    {
                        vScrollBar.Value -= verticalIncrement;
                    }
                    else
                    {
                        vScrollBar.Value = 0;
                    }
                }
            }
            catch (Exception)
            {
                MessageBox.Show(Config.OperationErrorMessage, Config.ApplicationName);
            }
        }

        /// <summary>
        /// Builds a store link for the current locale from Config.AmazonId and the product id and
        /// opens it in the browser through APIProvider; only "us", "uk" and "ca" have a link.
        /// </summary>
        private void MenuItemBuyNow_Click(object sender, EventArgs e)
        {
            try
            {
                string url = null;

                switch (Config.CurrentLocale)
                {
                    case "us":
                        url = "http://www.amazon.com/exec/obidos/redirect?tag=" + Config.AmazonId + "&path=dt%2Fupda-1.0-pocketpc%2Ftg%2Faa%2Fupda%2Fitem%2F-%2F" + amazonProductId;
                        break;
                    case "uk":
                        url = "http://www.amazon.co.uk/exec/obidos/ct/text/vnd.wap.wml/-/tg/aa/wml/uk/glance/-/" + amazonProductId + "/tag/" + Config.AmazonId;
                        break;
                    case "ca":
                        url = "http://www.amazon.ca/exec/obidis/ASIN/" + amazonProductId + "/tag/" + Config.AmazonId;
                        break;
                }
                APIProvider.OpenIE(url);
            }
            catch (Exception)
            {
                MessageBox.Show(Config.OperationErrorMessage, Config.ApplicationName);
            }
        }

        /// <summary>
        /// Refreshes the cart entry each time the form gets focus, so its count follows changes
        /// made in other windows; an empty cart disables it.
        /// </summary>
        private void ItemDetails_GotFocus(object sender, EventArgs e)
        {
            try
            {
                if (Config.ShoppingCartItemCount > 0)
                {
                    menuItemCart.Text = "Cart (" + Config.ShoppingCartItemCount.ToString() + ")";
                    menuItemCart.Enabled = true;
                }
                else
                {
                    menuItemCart.Text = "Cart (0)";
                    menuItemCart.Enabled = false;
                }
            }
            catch (Exception)
            {
                MessageBox.Show(Config.OperationErrorMessage, Config.ApplicationName);
            }
        }
    }

    #endregion
}
