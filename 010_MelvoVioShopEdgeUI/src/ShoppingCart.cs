/*
 * Shows the shopping cart on a small Windows CE form, ten titles per page, with the selected
 * item's price, the cart total, and a menu for details, paging, removing items, clearing the cart
 * and transferring the cart to Amazon. BuildPage adds any pending item and then calls BuildUI.
 * BuildUI also runs on every focus gain and after each removal, and always redraws from page one.
 * The fields currentPage, totalPages and cartItemIndex are shared by the paging and selection
 * methods, which map list rows back to cart indices. The transfer runs on a worker thread and
 * reports its state in threadRunning, which PreFilterMessage polls before letting a close go
 * ahead.
 */
using System;
using System.Drawing;
using System.Collections;
using System.Windows.Forms;
using MelvoVio.ShopEdge.OM;

namespace MelvoVio.ShopEdge.UI
{
	/// <summary>
	/// Summary description for ShoppingCart.
	/// </summary>
	public class ShoppingCart : System.Windows.Forms.Form, IMessageFilter
	{
		private System.Windows.Forms.MainMenu menuCart;
		private System.Windows.Forms.MenuItem menuItemMenu;
		private System.Windows.Forms.MenuItem menuItemUpdateCart;
		private System.Windows.Forms.MenuItem menuItemGoToPage;
		private System.Windows.Forms.MenuItem menuItemNewSearch;
		private System.Windows.Forms.MenuItem menuItemClearItem;
		private System.Windows.Forms.MenuItem menuItemExit;
		private System.Windows.Forms.ListView listViewShoppingCartItems;
		private System.Windows.Forms.ColumnHeader columnHeaderItemTitle;
		private ProgressBarPanel progressBarPanel;
		private System.Windows.Forms.MenuItem menuItemSeperator;
		private System.Windows.Forms.Label labelPriceValue;
		private System.Windows.Forms.Label labelPrice;
		private System.Windows.Forms.Panel panelMain;
		private System.Windows.Forms.Panel panelTop;
		private System.Windows.Forms.Label labelCartPage;
		private System.Windows.Forms.Panel panelRuler;
		private System.Windows.Forms.Panel panelBottom;
		private System.Windows.Forms.MenuItem menuItemSearchResults;
		private System.Windows.Forms.MenuItem menuItemGetDetails;
		private System.Windows.Forms.MenuItem menuItemTransferToAmazon;
		private System.Windows.Forms.Label labelTotalValue;
		private System.Windows.Forms.Label labelTotal;
		private System.Windows.Forms.MenuItem menuItemClearCart;
		private System.Windows.Forms.Label labelEmptyCart;
		/// <summary>
		/// Item waiting to be added. BuildPage adds it once and then nulls it, so later rebuilds do
		/// not add it again.
		/// </summary>
		private ResultItem resultItemToBeAdded; 
		private OM.ShoppingCart shoppingCart;
		/// <summary>
		/// Index into CartItems of the selected row. UpdateInformationFields sets it, and Clear
		/// Item and Get Details read it.
		/// </summary>
		private int cartItemIndex = 0;
		private int maxCartItemsPerPage = 10;
		/// <summary>
		/// One-based number of the page being shown.
		/// </summary>
		private int currentPage = 1;
		private int totalPages;
		private WhereFrom backPage;
		/// <summary>
		/// Holds "true" from the start of a transfer until the worker's finally block sets it to
		/// "false".
		/// </summary>
		private string threadRunning = string.Empty;
		public ResultItem ResultItemToBeAdded
		{
			set{resultItemToBeAdded = value;}

		}
		public WhereFrom BackPage
		{
			set{backPage = value;}

		}
		public OM.ShoppingCart Cart
		{
			get{return this.shoppingCart;}

		}

		/// <summary>
		/// Opens the cart without adding an item.
		/// </summary>
		public ShoppingCart(WhereFrom backPage) : this(null, backPage)
		{}

		public ShoppingCart(ResultItem resultItemToBeAdded,WhereFrom backPage) 
		{
			this.backPage = backPage;
			// The progress panel covers the whole form area and stays hidden behind the other
			// controls until a transfer starts.
			this.progressBarPanel = new ProgressBarPanel(100, 10000);
			this.progressBarPanel.Bounds = new Rectangle(0, 0, 176, 220);
			this.progressBarPanel.Title = "Getting data from Amazon...";
			this.progressBarPanel.Parent = this;
			this.progressBarPanel.Visible = false;
			this.progressBarPanel.SendToBack();
            ApplicationEx.DoEvents();
			InitializeComponent();			
			this.listViewShoppingCartItems.Font = new Font("Nina",9.0F, FontStyle.Regular);				
			this.resultItemToBeAdded = resultItemToBeAdded;
			shoppingCart = new OM.ShoppingCart();
			this.Text = "ShopEdge";
			// Registers the form so PreFilterMessage sees its window messages.
			ApplicationEx.AddMessageHandler(this);
		}

		
		/// <summary>
		/// On WM_CLOSE, waits in 10 ms sleeps while a transfer is running, giving up after about
		/// 102 sleeps (roughly one second). It always returns false, so every message still reaches
		/// the form.
		/// </summary>
		public  bool PreFilterMessage(ref Microsoft.WindowsCE.Forms.Message m) 
		{
			switch((WindowMessage)(m.Msg))    
			{
				case WindowMessage.WM_CLOSE:
					int count=0;
					while(threadRunning.Equals("true"))
					{
						System.Threading.Thread.Sleep(10);				
						if(count++ > 100)
							break;						
					}										
					break;
				case WindowMessage.WM_HIBERNATE:
					break;
			}
			return false;            
		}

		/// <summary>
		/// Redraws the cart. Any error is shown as the generic operation message.
		/// </summary>
		public void BuildPage()
		{
			try
			{				
				if (this.resultItemToBeAdded != null)
				{
					shoppingCart.AddItem(resultItemToBeAdded);
					this.resultItemToBeAdded = null;					
				} 
				BuildUI(null,null);
			}
			catch(Exception ex)
			{
				MessageBox.Show(OM.Config.OperationErrorMessage,OM.Config.ApplicationName);
			};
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
			this.menuCart = new System.Windows.Forms.MainMenu();
			this.menuItemGetDetails = new System.Windows.Forms.MenuItem();
			this.menuItemMenu = new System.Windows.Forms.MenuItem();
			this.menuItemTransferToAmazon = new System.Windows.Forms.MenuItem();
			this.menuItemUpdateCart = new System.Windows.Forms.MenuItem();
			this.menuItemClearItem = new System.Windows.Forms.MenuItem();
			this.menuItemClearCart = new System.Windows.Forms.MenuItem();
			this.menuItemGoToPage = new System.Windows.Forms.MenuItem();
			this.menuItemSeperator = new System.Windows.Forms.MenuItem();
			this.menuItemSearchResults = new System.Windows.Forms.MenuItem();
			this.menuItemNewSearch = new System.Windows.Forms.MenuItem();
			this.menuItemExit = new System.Windows.Forms.MenuItem();
			this.listViewShoppingCartItems = new System.Windows.Forms.ListView();
			this.columnHeaderItemTitle = new System.Windows.Forms.ColumnHeader();
			this.labelTotalValue = new System.Windows.Forms.Label();
			this.labelPriceValue = new System.Windows.Forms.Label();
			this.labelPrice = new System.Windows.Forms.Label();
			this.labelTotal = new System.Windows.Forms.Label();
			this.panelMain = new System.Windows.Forms.Panel();
			this.panelRuler = new System.Windows.Forms.Panel();
			this.panelTop = new System.Windows.Forms.Panel();
			this.labelCartPage = new System.Windows.Forms.Label();
			this.panelBottom = new System.Windows.Forms.Panel();
			this.labelEmptyCart = new System.Windows.Forms.Label();
			// 
			// menuCart
			// 
			this.menuCart.MenuItems.Add(this.menuItemGetDetails);
			this.menuCart.MenuItems.Add(this.menuItemMenu);
			// 
			// menuItemGetDetails
			// 
			this.menuItemGetDetails.Text = "Get Details";
			this.menuItemGetDetails.Click += new System.EventHandler(this.MenuItemGetDetails_Click);
			// 
			// menuItemMenu
			// 
			this.menuItemMenu.MenuItems.Add(this.menuItemTransferToAmazon);
			this.menuItemMenu.MenuItems.Add(this.menuItemUpdateCart);
			this.menuItemMenu.MenuItems.Add(this.menuItemGoToPage);
			this.menuItemMenu.MenuItems.Add(this.menuItemSeperator);
			this.menuItemMenu.MenuItems.Add(this.menuItemSearchResults);
			this.menuItemMenu.MenuItems.Add(this.menuItemNewSearch);
			this.menuItemMenu.MenuItems.Add(this.menuItemExit);
			this.menuItemMenu.Text = "Menu";
			// 
			// menuItemTransferToAmazon
			// 
			this.menuItemTransferToAmazon.Text = "Transfer To Amazon";
			this.menuItemTransferToAmazon.Click += new System.EventHandler(this.MenuItemTransferToAmazon_Click);
			// 
			// menuItemUpdateCart
			// 
			this.menuItemUpdateCart.MenuItems.Add(this.menuItemClearItem);
			this.menuItemUpdateCart.MenuItems.Add(this.menuItemClearCart);
			this.menuItemUpdateCart.Text = "Update Cart";
			// 
			// menuItemClearItem
			// 
			this.menuItemClearItem.Text = "Clear Item";
			this.menuItemClearItem.Click += new System.EventHandler(this.MenuItemClear_Click);
			// 
			// menuItemClearCart
			// 
			this.menuItemClearCart.Text = "Clear Cart";
			this.menuItemClearCart.Click += new System.EventHandler(this.MenuItemClearCart_Click);
			// 
			// menuItemGoToPage
			// 
			this.menuItemGoToPage.Text = "Go to Page";
			// 
			// menuItemSeperator
			// 
			this.menuItemSeperator.Text = "-";
			// 
			// menuItemSearchResults
			// 
			this.menuItemSearchResults.Text = "Search Results";
			this.menuItemSearchResults.Click += new System.EventHandler(this.MenuItemSearchResults_Click);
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
			// listViewShoppingCartItems
			// 
			this.listViewShoppingCartItems.Columns.Add(this.columnHeaderItemTitle);
			this.listViewShoppingCartItems.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None;
			this.listViewShoppingCartItems.Location = new System.Drawing.Point(6, 32);
			this.listViewShoppingCartItems.Size = new System.Drawing.Size(156, 90);
			this.listViewShoppingCartItems.View = System.Windows.Forms.View.SmallIcon;
			this.listViewShoppingCartItems.KeyDown += new System.Windows.Forms.KeyEventHandler(this.EventHandler_KeyDown);
			this.listViewShoppingCartItems.ItemActivate += new System.EventHandler(this.ListViewShoppingCartItems_ItemActivate);
			this.listViewShoppingCartItems.SelectedIndexChanged += new System.EventHandler(this.ListViewShoppingCartItems_SelectedIndexChanged);
			// 
			// columnHeaderItemTitle
			// 
			this.columnHeaderItemTitle.Text = "Title";
			this.columnHeaderItemTitle.Width = 600;
			// 
			// labelTotalValue
			// 
			this.labelTotalValue.Font = new System.Drawing.Font("Nina", 9F, System.Drawing.FontStyle.Bold);
			this.labelTotalValue.Location = new System.Drawing.Point(44, 27);
			this.labelTotalValue.Size = new System.Drawing.Size(120, 22);
			// 
			// labelPriceValue
			// 
			this.labelPriceValue.Font = new System.Drawing.Font("Nina", 9F, System.Drawing.FontStyle.Bold);
			this.labelPriceValue.ForeColor = System.Drawing.Color.Red;
			this.labelPriceValue.Location = new System.Drawing.Point(44, 0);
			this.labelPriceValue.Size = new System.Drawing.Size(120, 22);
			// 
			// labelPrice
			// 
			this.labelPrice.Font = new System.Drawing.Font("Nina", 9F, System.Drawing.FontStyle.Bold);
			this.labelPrice.ForeColor = System.Drawing.Color.FromArgb(((System.Byte)(153)), ((System.Byte)(0)), ((System.Byte)(0)));
			this.labelPrice.Location = new System.Drawing.Point(6, 0);
			this.labelPrice.Size = new System.Drawing.Size(36, 22);
			this.labelPrice.Text = "Price:";
			this.labelPrice.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// labelTotal
			// 
			this.labelTotal.Font = new System.Drawing.Font("Nina", 9F, System.Drawing.FontStyle.Bold);
			this.labelTotal.ForeColor = System.Drawing.Color.FromArgb(((System.Byte)(153)), ((System.Byte)(0)), ((System.Byte)(0)));
			this.labelTotal.Location = new System.Drawing.Point(6, 27);
			this.labelTotal.Size = new System.Drawing.Size(36, 22);
			this.labelTotal.Text = "Total:";
			this.labelTotal.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// panelMain
			// 
			this.panelMain.BackColor = System.Drawing.Color.FromArgb(((System.Byte)(254)), ((System.Byte)(246)), ((System.Byte)(216)));
			this.panelMain.Controls.Add(this.panelRuler);
			this.panelMain.Controls.Add(this.panelTop);
			this.panelMain.Controls.Add(this.listViewShoppingCartItems);
			this.panelMain.Controls.Add(this.panelBottom);
			this.panelMain.Controls.Add(this.labelEmptyCart);
			this.panelMain.Size = new System.Drawing.Size(176, 220);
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
			this.panelTop.Controls.Add(this.labelCartPage);
			this.panelTop.Size = new System.Drawing.Size(176, 22);
			// 
			// labelCartPage
			// 
			this.labelCartPage.Font = new System.Drawing.Font("Nina", 9F, System.Drawing.FontStyle.Bold);
			this.labelCartPage.Location = new System.Drawing.Point(6, 4);
			this.labelCartPage.Size = new System.Drawing.Size(176, 22);
			this.labelCartPage.Text = "Cart";
			// 
			// panelBottom
			// 
			this.panelBottom.BackColor = System.Drawing.Color.FromArgb(((System.Byte)(254)), ((System.Byte)(246)), ((System.Byte)(216)));
			this.panelBottom.Controls.Add(this.labelPrice);
			this.panelBottom.Controls.Add(this.labelTotal);
			this.panelBottom.Controls.Add(this.labelPriceValue);
			this.panelBottom.Controls.Add(this.labelTotalValue);
			this.panelBottom.Location = new System.Drawing.Point(0, 130);
			this.panelBottom.Size = new System.Drawing.Size(169, 48);
			// 
			// labelEmptyCart
			// 
			this.labelEmptyCart.Font = new System.Drawing.Font("Nina", 9F, System.Drawing.FontStyle.Regular);
			this.labelEmptyCart.Location = new System.Drawing.Point(6, 32);
			this.labelEmptyCart.Size = new System.Drawing.Size(152, 44);
			this.labelEmptyCart.Text = "Your Shopping Cart is Empty.";
			this.labelEmptyCart.Visible = false;
			// 
			// ShoppingCart
			// 
			this.BackColor = System.Drawing.Color.FromArgb(((System.Byte)(254)), ((System.Byte)(246)), ((System.Byte)(216)));
			this.ClientSize = new System.Drawing.Size(176, 180);
			this.Controls.Add(this.panelMain);
			this.Font = new System.Drawing.Font("Nina", 9F, System.Drawing.FontStyle.Regular);
			this.Menu = this.menuCart;
			this.Text = "ShopEdge";
			this.KeyDown += new System.Windows.Forms.KeyEventHandler(this.EventHandler_KeyDown);
			this.GotFocus += new System.EventHandler(this.ShoppingCart_GotFocus);
			this.Load += new System.EventHandler(this.Cart_Load);

		}
		#endregion

		/// <summary>
		/// Fills the list with at most maxCartItemsPerPage titles, counting down from
		/// startCartItemIndex toward zero. For example, with 23 items on page 2 the start is 12, so
		/// the rows show indices 12 down to 3. The selection handler is detached while the list is
		/// cleared and refilled, and reattached before row 0 is selected so that this selection
		/// updates the price and cartItemIndex.
		/// </summary>
		private void PopulateCartItemListBox(int startCartItemIndex)
		{
			this.listViewShoppingCartItems.SelectedIndexChanged -= new System.EventHandler(this.ListViewShoppingCartItems_SelectedIndexChanged);
			listViewShoppingCartItems.Items.Clear();
			for (int index = startCartItemIndex; (index >= 0) && (index > (startCartItemIndex- maxCartItemsPerPage)); index--)
			{
				listViewShoppingCartItems.Items.Add(new ListViewItem(shoppingCart.CartItems[index].Title));
			}
			this.listViewShoppingCartItems.SelectedIndexChanged += new System.EventHandler(this.ListViewShoppingCartItems_SelectedIndexChanged);
			if (listViewShoppingCartItems.Items.Count != 0)
			{
				listViewShoppingCartItems.Items[0].Selected = true;
				listViewShoppingCartItems.Items[0].Focused = true;
				// Re-enables every menu option, including Go to Page. Callers that need a one-page
				// cart to keep that option disabled must rebuild the submenu afterwards.
				ShowCartControlsAndEnableMenuOptions();
			}
			
		}

		/// <summary>
		/// Lists up to Config.PageMenuSize pages starting at currentPage, then adds Next if more
		/// pages follow and Previous unless on page 1. For example, a size of 5 with 7 pages on
		/// page 1 gives Pg 1 to Pg 5 and Next. The first entry is checked because it is always the
		/// current page.
		/// </summary>
		private void BuildGotoPageSubMenu()
		{
			menuItemGoToPage.MenuItems.Clear();
			// BuildUI only reaches here when the cart has items, so totalPages is at least 1.
			if(this.totalPages == 1) 
			{
				menuItemGoToPage.Enabled = false;
				return;
			}			
			this.menuItemGoToPage.Enabled = true;					
			SubMenuEventHandler menuEvent = new SubMenuEventHandler(this.SubMenuGoToPage_Click);
			ArrayList menuList = new ArrayList();
			for (int count = currentPage; count <= totalPages && count <= (currentPage + (Config.PageMenuSize-1)); count++)
			{
				menuList.Add("Pg " + count.ToString());					
			}			
			if(currentPage + (Config.PageMenuSize-1) < totalPages)
				menuList.Add("Next");
			if(currentPage != 1)
				menuList.Add("Previous");
			MenuBuilder.BuildMenu(menuItemGoToPage,menuEvent,menuList);			
			if(menuItemGoToPage.MenuItems.Count != 0)
				menuItemGoToPage.MenuItems[0].Checked = true;
		}

		/// <summary>
		/// EventHandler form, so it matches the signature of the other display handlers.
		/// </summary>
		private void DisplayEmptyCart(object sender, EventArgs e)
		{
			HideCartControlsAndDisableMenuOptions();
			this.labelCartPage.Text = "Cart";
			this.labelEmptyCart.Visible = true;
		}

		private void DisplayEmptyCart()
		{
			this.DisplayEmptyCart(null, null);
		}

		private void HideCartControlsAndDisableMenuOptions()
		{
			this.menuItemUpdateCart.Enabled = false;
			this.menuItemClearCart.Enabled = false;
			this.menuItemClearItem.Enabled = false;
			this.menuItemGetDetails.Enabled = false;	
			this.menuItemGoToPage.Enabled = false;	
			this.menuItemTransferToAmazon.Enabled = false;	
			this.labelPrice.Visible = false;
			this.labelPriceValue.Visible = false;
			this.labelTotal.Visible = false;
			this.labelTotalValue.Visible = false;
			this.listViewShoppingCartItems.Visible = false;
		}

		private void ShowCartControlsAndEnableMenuOptions()
		{
			this.menuItemUpdateCart.Enabled = true;
			this.menuItemClearCart.Enabled = true;
			this.menuItemClearItem.Enabled = true;
			this.menuItemGetDetails.Enabled = true;			
			this.menuItemGoToPage.Enabled = true;			
			this.menuItemTransferToAmazon.Enabled = true;			
			this.labelPrice.Visible = true;
			this.labelPriceValue.Visible = true;
			this.labelTotal.Visible = true;
			this.labelTotalValue.Visible = true;
			this.listViewShoppingCartItems.Visible = true;
		}

		/// <summary>
		/// Rounds the page count up. For example, 23 items give 3 pages. Filling starts at the
		/// highest index.
		/// </summary>
		private void DisplayFirstPage(object sender, EventArgs e)
		{
			totalPages = (int)Math.Ceiling(shoppingCart.CartItems.Count/(double)maxCartItemsPerPage);
			currentPage = 1;
			PopulateCartItemListBox(shoppingCart.CartItems.Count-1);
			// Runs after PopulateCartItemListBox so that disabling the menu for a single page is
			// not undone.
			BuildGotoPageSubMenu();
			this.labelCartPage.Text = "Cart (Pg " + currentPage + " of " + totalPages + ")";
		}

		private void DisplayFirstPage()
		{
			this.DisplayFirstPage(null, null);
		}

		/// <summary>
		/// Asks the cart to create itself. A non-empty ErrorMessage shows a message, but the caller
		/// goes on.
		/// </summary>
		private void CreateShoppingCart()
		{
			shoppingCart.CreateCart();
			if(shoppingCart.ErrorMessage != null && shoppingCart.ErrorMessage.Length != 0)
			{
				MessageBox.Show(Config.OperationErrorMessage,Config.ApplicationName);
			}
		}

		/// <summary>
		/// Converts the selected row back to a cart index. For example, with 23 items, on page 2 at
		/// row 4, the index is 22 - 10 - 4 = 8. This reverses the countdown used in
		/// PopulateCartItemListBox.
		/// </summary>
		private void UpdateInformationFields()
		{
			cartItemIndex = shoppingCart.CartItems.Count-1 - (currentPage-1) * maxCartItemsPerPage - this.listViewShoppingCartItems.SelectedIndices[0];			
			this.labelPriceValue.Text = shoppingCart.CartItems[cartItemIndex].Price;
		}
		
		
		/// <summary>
		/// Disables Get Details and the main menu so no other action starts during the transfer.
		/// DoEvents lets the panel paint before the worker begins.
		/// </summary>
		private void ShowProgressBar()
		{
			this.progressBarPanel.Visible = true;
			this.progressBarPanel.BringToFront();
			this.menuItemGetDetails.Enabled = false;
			this.menuItemMenu.Enabled = false;
			this.progressBarPanel.Start();
			Factoid fact = Factoids.GetFact();
			progressBarPanel.MessageTitle = fact.Title;
			progressBarPanel.MessageBody = fact.Fact;
            ApplicationEx.DoEvents();
		}

		/// <summary>
		/// Has the EventHandler signature so the worker thread can call it through Invoke.
		/// </summary>
		private void HideProgressBar(object sender, EventArgs e)
		{
			this.progressBarPanel.Stop();
			this.progressBarPanel.Visible = false;
			this.progressBarPanel.SendToBack();
			this.menuItemGetDetails.Text = "Get Details";
			this.menuItemGetDetails.Enabled = true;
			this.menuItemMenu.Enabled = true;	
            ApplicationEx.DoEvents();
		}

		private void HideProgressBar()
		{
			HideProgressBar(null,null);
		}
		/// <summary>
		/// Search Results is enabled only when that window exists. With no items, or a null item
		/// list, the empty-cart message is shown instead.
		/// </summary>
		private void BuildUI(object sender, EventArgs e)
		{
			if(shoppingCart.CartItems != null && shoppingCart.CartItems.Count != 0 )
			{
				this.labelEmptyCart.Visible = false;
				if(WindowManager.Windows.DoesWindowExist("SearchResults"))
				{
					menuItemSearchResults.Enabled = true;
				}
				else
				{
					menuItemSearchResults.Enabled=false;
				}
				DisplayFirstPage();				
				labelTotalValue.Text = shoppingCart.GetCartTotalPrice();								
				if(listViewShoppingCartItems.Items.Count>0)
				{
					this.listViewShoppingCartItems.Focus();
					this.listViewShoppingCartItems.Items[0].Selected = true;
				}
			}
			else
			{
				DisplayEmptyCart();				
			}
		}

		/// <summary>
		/// Reuses an existing ItemDetails window by setting its product, pointing its back page at
		/// the search results when that window exists, and rebuilding it. Otherwise it creates a
		/// new window. Both paths use cartItemIndex as last set by the selection.
		/// </summary>
		private void GotoItemDetailsPage()
		{
			if(WindowManager.Windows.DoesWindowExist("ItemDetails"))
			{
				((ItemDetails)WindowManager.Windows.GetWindow("ItemDetails")).AmazonProductId = shoppingCart.CartItems[cartItemIndex].AmazonProductId;
				if (WindowManager.Windows.DoesWindowExist("SearchResults"))
				{
					((ItemDetails)WindowManager.Windows.GetWindow("ItemDetails")).BackPage = WhereFrom.SearchResults;
				}				
				WindowManager.Windows.ShowWindow("ItemDetails", WhereFrom.ShoppingCart);
				((ItemDetails)WindowManager.Windows.GetWindow("ItemDetails")).BuildPage();
			}
			else
			{
				WindowManager.Windows.NewWindow(new ItemDetails(shoppingCart.CartItems[cartItemIndex].AmazonProductId, shoppingCart.CartItems[cartItemIndex].ProductGroup, WhereFrom.ShoppingCart));
			}
		}

		/// <summary>
		/// Creates the cart and then transfers the items, but only when the cart is not empty.
		/// </summary>
		private void SynchronizeCart(bool sendEmail)
		{
			this.CreateShoppingCart();			
			if (shoppingCart.CartItems.Count != 0)
			{
				shoppingCart.TransferCart();				
			}			
		}

		/// <summary>
		/// Runs on the worker thread. For locale "us" it opens PocketPurchaseURL, and for "uk" and
		/// "ca" it opens PurchaseURL. Any other locale opens nothing. The null check is made on
		/// PurchaseURL for every locale.
		/// </summary>
		private void TransferCartToAmazon()
		{			
			try
			{				
				SynchronizeCart(false);		
				if(shoppingCart.PurchaseURL != null)
				{
					switch(Config.CurrentLocale)
					{
						case "us":
							APIProvider.OpenIE(shoppingCart.PocketPurchaseURL);
							break;
						case "uk":
							APIProvider.OpenIE(shoppingCart.PurchaseURL);
							break;
						case "ca":
							APIProvider.OpenIE(shoppingCart.PurchaseURL);
							break;
					}					
				}
				else
				{
					MessageBox.Show(Config.OperationErrorMessage,Config.ApplicationName);
				}
			}
			catch(Exception ex)
			{
				MessageBox.Show(Config.OperationErrorMessage,Config.ApplicationName);
			}
			finally
			{
				// Marks the transfer as finished. This sits in finally so that the close wait in
				// PreFilterMessage ends even when the transfer throws, and comes before the Invoke
				// below so that wait never holds up the UI thread the Invoke needs.
				lock(threadRunning)
				{
					threadRunning = "false";
				}
				// This runs on the worker thread, so the progress panel is hidden through Invoke
				// on the UI thread. The form may already be closed by then.
				try
				{
					this.Invoke(new EventHandler(this.HideProgressBar));
				}
				catch(ObjectDisposedException)
				{
				}
				catch(InvalidOperationException)
				{
				}
			}
        }

		/// <summary>
		/// Escape goes back to backPage only while Get Details is enabled. That option is disabled
		/// for an empty cart and while the progress panel is showing.
		/// </summary>
		private void EventHandler_KeyDown(object sender, KeyEventArgs e)
		{
			try
			{
				if (this.menuItemGetDetails.Enabled && (e.KeyCode).ToString().Equals("Escape"))
				{
					e.Handled = true;
					if(WindowManager.Windows.DoesWindowExist(backPage.ToString()))
					{
						WindowManager.Windows.ShowWindow(backPage.ToString(), WhereFrom.ShoppingCart);
					}
				}
			}		
			catch(Exception ex)
			{
				MessageBox.Show(Config.OperationErrorMessage,Config.ApplicationName);
			};
		}
						
		/// <summary>
		/// Builds the page when the form first loads.
		/// </summary>
		private void Cart_Load(object sender, System.EventArgs e)
		{
			try
			{
				BuildPage();
			}
			catch(Exception ex)
			{
				MessageBox.Show(Config.OperationErrorMessage,Config.ApplicationName);
			};			

		}

		/// <summary>
		/// Selecting the page already checked does nothing. The page numbers are read back from the
		/// menu text after the three-character "Pg " prefix.
		/// </summary>
		private void SubMenuGoToPage_Click(object sender, System.EventArgs e)
		{
			try
			{
				MenuItem menu = (MenuItem)sender;
				if(menu.Checked)
				{
					return;
				}
				string menuForm = menu.Text;
				switch(menu.Text)
				{
					case "Next":
						// Next moves one past the last page listed. For example, with a size of 5
						// and Pg 1 to Pg 5 shown, it moves to page 6.
						this.currentPage = Convert.ToInt32(menuItemGoToPage.MenuItems[Config.PageMenuSize-1].Text.Substring(3))+1;
						break;
					case "Previous":
						// Previous moves back one window. For example, a first entry of Pg 6 with
						// size 5 gives page 1.
						this.currentPage = Convert.ToInt32(menuItemGoToPage.MenuItems[0].Text.Substring(3))- Config.PageMenuSize;
						break;
					default: 
						// The checked entry sits at (currentPage-1) % PageMenuSize. This holds
						// because Next and Previous keep each window starting at a multiple of
						// PageMenuSize plus one.
						this.menuItemGoToPage.MenuItems[(this.currentPage-1)%Config.PageMenuSize].Checked = false;
						this.currentPage = Convert.ToInt32(menu.Text.Substring(3));						
						this.menuItemGoToPage.MenuItems[(this.currentPage-1)%Config.PageMenuSize].Checked = true;						
						break;
				}			
				this.labelCartPage.Text = "Cart (Pg "+ currentPage + " of " + totalPages + ")";
				// First cart index on the new page. For example, 23 items on page 3 give 22 - 20 =
				// 2, so the rows show indices 2 to 0.
				int startIndex = shoppingCart.CartItems.Count -1 - maxCartItemsPerPage *(currentPage-1); 
				PopulateCartItemListBox(startIndex);
				// Only Next and Previous change which pages are listed, so only they rebuild the
				// submenu.
				if(menuForm.Equals("Next") || menuForm.Equals("Previous"))
					BuildGotoPageSubMenu();
			}
			catch(Exception ex)
			{
				MessageBox.Show(Config.OperationErrorMessage,Config.ApplicationName);
			};			
		}

		/// <summary>
		/// Removes the item last selected and redraws, which returns to page one.
		/// </summary>
		private void MenuItemClear_Click(object sender, System.EventArgs e)
		{
			try
			{
				shoppingCart.RemoveItem(cartItemIndex);
				BuildUI(null, null);
			}
			catch(Exception ex)
			{
				MessageBox.Show(Config.OperationErrorMessage,Config.ApplicationName);
			};
		}

		private void ListViewShoppingCartItems_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			try
			{
				// Clearing the list or moving the selection can leave nothing selected, and
				// UpdateInformationFields needs row 0 of the selected rows.
				if(this.listViewShoppingCartItems.SelectedIndices.Count != 0)
				{					
					UpdateInformationFields();					
				}
			}
			catch(Exception ex)
			{
				MessageBox.Show(Config.OperationErrorMessage,Config.ApplicationName);
			};
		}

		/// <summary>
		/// Resets the Search window before showing it.
		/// </summary>
		private void MenuItemNewSearch_Click(object sender, System.EventArgs e)
		{
			try
			{
				((Search)WindowManager.Windows.GetWindow("Search")).Reset();
				WindowManager.Windows.ShowWindow("Search", WhereFrom.ShoppingCart);
			}
			catch(Exception ex)
			{
				MessageBox.Show(Config.OperationErrorMessage,Config.ApplicationName);
			};
		}				

		private void MenuItemGetDetails_Click(object sender, System.EventArgs e)
		{
			try
			{
				GotoItemDetailsPage();
			}
			catch(Exception ex)
			{
				MessageBox.Show(Config.OperationErrorMessage,Config.ApplicationName);
			};
		}

		/// <summary>
		/// Saves preferences and exits. Any error here is ignored without a message.
		/// </summary>
		private void MenuItemExit_Click(object sender, System.EventArgs e)
		{
			try
			{
                ApplicationEx.DoEvents();
				Initializer.SavePreferencesToFile();
                ApplicationEx.Exit();
			}
			catch(Exception ex)
			{
			};
		}

		private void MenuItemSearchResults_Click(object sender, System.EventArgs e)
		{
			try
			{
				WindowManager.Windows.ShowWindow("SearchResults", WhereFrom.ShoppingCart);
			}
			catch(Exception ex)
			{
				MessageBox.Show(Config.OperationErrorMessage,Config.ApplicationName);
			};
		}

		private void ListViewShoppingCartItems_ItemActivate(object sender, System.EventArgs e)
		{
			try
			{
				if (this.menuItemGetDetails.Enabled)
				{
					GotoItemDetailsPage();
				}
			}
			catch(Exception ex)
			{
				MessageBox.Show(Config.OperationErrorMessage,Config.ApplicationName);
			};
		}

		private void MenuItemTransferToAmazon_Click(object sender, System.EventArgs e)
		{
			try
			{
				// The progress panel is shown before the worker starts, and the flag is set first
				// so that a close arriving before the thread runs still waits.
				ShowProgressBar();
				lock(threadRunning)
				{
					threadRunning = "true";
				}
				System.Threading.Thread transferToAmazonThread = new System.Threading.Thread(new System.Threading.ThreadStart(this.TransferCartToAmazon));
				transferToAmazonThread.Start();
			}
			catch(Exception ex)
			{
				MessageBox.Show(Config.OperationErrorMessage,Config.ApplicationName);
			};
		}

		/// <summary>
		/// Empties the cart, and the redraw then shows the empty-cart message.
		/// </summary>
		private void MenuItemClearCart_Click(object sender, System.EventArgs e)
		{
			try
			{
				shoppingCart.ClearCart();
				BuildUI(null,null);
			}
			catch(Exception ex)
			{
				MessageBox.Show(Config.OperationErrorMessage,Config.ApplicationName);
			};
		}

		/// <summary>
		/// Redraws on every focus gain, so returning to this form always lands on page one.
		/// </summary>
		private void ShoppingCart_GotFocus(object sender, System.EventArgs e)
		{
			try
			{
				BuildUI(null,null);
			}
			catch(Exception ex)
			{
				MessageBox.Show(Config.OperationErrorMessage,Config.ApplicationName);
			};
			
		}
	}	
}
