// ShopEdge's jobs through its object model and provider, joined as the UI joins them, on the stand-in's catalogue.
using System;
using System.Collections;
using System.Drawing;
using System.IO;
using System.Net;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;
using System.Xml;
using MelvoVio.ShopEdge.OM;
using MelvoVio.ShopEdge.UI;
using Xunit;

namespace ShopEdge.Tests
{
	public class ShopEdgeTests
	{
		/// <summary>
		/// Folder of the assembly that holds Welcome; Config.xml, Version.txt and Preferences.xml
		/// are read from and written to this folder.
		/// </summary>
		static readonly string dir = Path.GetDirectoryName(typeof(Welcome).Assembly.Location);

		/// <summary>
		/// xUnit builds a new instance for each test, so this runs before every test and each test
		/// starts from the same setup.
		/// </summary>
		public ShopEdgeTests()
		{
			// As Welcome.LoadSetupDetails: locale, service URL, then Config.xml (seeded from the program's resource).
			Config.CurrentLocale = "us";
			Query.SetServiceUrl();
			new Initializer(dir, "Config.xml", "Version.txt").Setup();
			// Products.Reset and ClearCart run after Setup. Search fields, sort orders and cart
			// items left by one test would otherwise change the counts that the next test asserts.
			Products.Reset();
			new MelvoVio.ShopEdge.OM.ShoppingCart().ClearCart();
		}

		/// <summary>
		/// The handler is attached before ExecuteQuery, so an answer that comes at once is still
		/// caught. The call blocks for up to 10 s. The result can be null, as with a search that
		/// finds nothing. Each call on the same query adds another handler, and older handlers
		/// write only to their own finished locals.
		/// </summary>
		static SearchResult Run(Query query)
		{
			SearchResult result = null;
			ManualResetEvent done = new ManualResetEvent(false);
			query.DataAvailable += delegate(SearchResult r) { result = r; done.Set(); };
			query.ExecuteQuery();
			Assert.True(done.WaitOne(10000), "no answer");
			return result;
		}

		/// <summary>
		/// The fields are saved for the type as the UI saves them, and GetQuery builds the query
		/// from that saved state. Position matters: the Books tests pass the keyword first, the
		/// author-style name second and the ISBN third.
		/// </summary>
		static Query Search(string type, params string[] fields)
		{
			Products.SaveState(type, fields);
			return Products.GetQuery(type);
		}

		/// <summary>
		/// Reads a non-public instance or static field by name. A wrong name makes GetField return
		/// null, so GetValue then throws a NullReferenceException instead of giving a clear
		/// message.
		/// </summary>
		static object Field(object o, string name)
		{
			return o.GetType().GetField(name, BindingFlags.Instance | BindingFlags.NonPublic | BindingFlags.Static).GetValue(o);
		}

		static void Pump(Func<bool> done)
		{
			// Runs the message loop at most 200 times with 25 ms sleeps (about 5 s) and stops
			// early once done() is true. It never fails by itself, so callers assert afterwards.
			for (int i = 0; i < 200 && !done(); i++) { Application.DoEvents(); Thread.Sleep(25); }
		}

		// A 60x90 picture from a local web server, as the shop's image host sends it.
		static string ServeImage()
		{
			// Port 0 lets the OS pick a free port. The probe is stopped at once so that
			// HttpListener can bind that port.
			System.Net.Sockets.TcpListener probe = new System.Net.Sockets.TcpListener(IPAddress.Loopback, 0);
			probe.Start();
			string url = "http://127.0.0.1:" + ((IPEndPoint)probe.LocalEndpoint).Port + "/";
			probe.Stop();
			HttpListener server = new HttpListener();
			server.Prefixes.Add(url);
			server.Start();
			MemoryStream png = new MemoryStream();
			// A blank 60x90 PNG. The picture tests check scaling against this size: 45x68 in
			// ItemDetails, and height*60/90 wide in the large view.
			new Bitmap(60, 90).Save(png, System.Drawing.Imaging.ImageFormat.Png);
			// A background thread sends the same PNG in answer to every request, whatever the
			// path. IsBackground keeps it from holding the process open.
			new Thread(delegate() { while (true) { HttpListenerResponse r = server.GetContext().Response; r.OutputStream.Write(png.ToArray(), 0, (int)png.Length); r.Close(); } }) { IsBackground = true }.Start();
			return url + "i.png";
		}

		[Fact]
		public void SearchCategoryByKeywordPagesTenToAPage()
		{
			Query query = Search("Books", "garden", "", "");
			SearchResult first = Run(query);
			// 11 matches at 10 to a page give 2 pages, and the first page holds 10 items.
			Assert.Equal(11, first.TotalResults);
			Assert.Equal(2, first.TotalPages);
			Assert.Equal(10, first.ResultItems.Count);
			// The same query is run again with only the page changed. Page 2 holds the 11th match.
			query.CurrentPage = 2;
			Assert.Equal("Gardening with Children", Run(query).ResultItems[0].Title);
		}

		[Fact]
		public void SearchWithNoMatchGivesNoResult()
		{
			// A search with no match gives a null result, not an empty list.
			Assert.Null(Run(Search("Music", "rain", "Elsa Ray")));
		}

		[Fact]
		public void IsbnLookupGivesTheItemWithDetails()
		{
			SearchResult result = Run(Search("Books", "", "", "0000000101"));
			ResultItem item = result.ResultItems[0];
			Assert.Equal(1, result.ResultItems.Count);
			Assert.Equal("$24.95", item.ListPrice);
			Assert.Equal("$18.71", item.Price);
			Assert.Equal("Usually ships in 1 to 2 weeks", item.Availability);
			Assert.Equal("Ann Marsh", item.InfoFieldList[0].KeyValue);
			Assert.Equal("Greenleaf Press", item.InfoFieldList[1].KeyValue);
			Assert.Equal(4.0m, item.AverageRating);
			// 7 reviews at five to a page (see ReviewsComeFiveToAPage) give 2 pages.
			Assert.Equal(2, item.Review.TotalPages);
			Assert.Equal("Clear advice for every month. The planting tables alone are worth the price.", item.Review.CustomerReviews[0].Comment);
		}

		[Fact]
		public void WishListByEmailListsItsItems()
		{
			SearchResult result = Run(Search("WishList", "Jane_Doe@example.com"));
			Assert.Equal(3, result.TotalResults);
			Assert.Equal("Night Garden", result.ResultItems[2].Title);
			// An unknown email gives null, like an empty search.
			Assert.Null(Run(Search("WishList", "nobody@example.com")));
		}

		[Fact]
		public void SortByPriceOrdersTheResults()
		{
			// The sort is set before Search, so the query that GetQuery builds already uses it.
			// The order is named by its menu text.
			Products.SetSortOrder("Books", "Price: High to Low");
			Query query = Search("Books", "", "Tom Reed", "");
			ResultItemList items = Run(query).ResultItems;
			Assert.Equal(new[] { "The Patient Gardener", "The Winter Garden", "Pond Life" }, new[] { items[0].Title, items[1].Title, items[2].Title });
		}

		[Fact]
		public void SimilarProductsAreTheOthersOfTheCategory()
		{
			// Only saves Music as the current search. The returned query is not used.
			Search("Music", "", "");
			SearchResult result = Run(Products.GetSimilarQuery("B000000201"));
			Assert.Equal(3, result.TotalResults);
			Assert.DoesNotContain("Morning Light", new[] { result.ResultItems[0].Title, result.ResultItems[1].Title, result.ResultItems[2].Title });
		}

		[Fact]
		public void ReviewsComeFiveToAPage()
		{
			Query query = new Query();
			Review review = null;
			ManualResetEvent done = new ManualResetEvent(false);
			query.ReviewDataAvailable += delegate(Review r) { review = r; done.Set(); };
			// The page is set before ExecuteReviewQuery. With 7 reviews, page 1 holds 5 and page 2
			// holds the remaining 2.
			query.CurrentPage = 2;
			query.ExecuteReviewQuery("0000000101");
			Assert.True(done.WaitOne(10000));
			Assert.Equal(7, review.TotalCustomerReviews);
			Assert.Equal(2, review.CustomerReviews.Count);
			Assert.Equal("Not for balconies", review.CustomerReviews[1].Summary);
		}

		[Fact]
		public void CartIsTransferredToTheShop()
		{
			MelvoVio.ShopEdge.OM.ShoppingCart cart = new MelvoVio.ShopEdge.OM.ShoppingCart();
			foreach (ResultItem item in Run(Search("Books", "", "Ann Marsh", "")).ResultItems)
				cart.AddItem(item);
			// The author search gives two items and the lookup one more, so the count reaches 3.
			cart.AddItem(Run(Search("Books", "", "", "0000000104")).ResultItems[0]);
			Assert.Equal(3, Config.ShoppingCartItemCount);
			// CreateCart comes before TransferCart. After the transfer, the item IDs come from the
			// shop and start with "U", and the purchase URL carries an hmac parameter with no raw
			// '+'.
			cart.CreateCart();
			cart.TransferCart();
			Assert.Null(cart.ErrorMessage);
			Assert.StartsWith("U", cart.CartItems[0].CartItemID);
			Assert.Contains("&hmac=", cart.PocketPurchaseURL);
			Assert.DoesNotContain("+", cart.PocketPurchaseURL);
			Assert.StartsWith("https://www.amazon.com/gp/cart/aws-merge.html?cart-id=", cart.PurchaseURL);
		}

		[Fact]
		public void CartMenuShowsTheCountWhenTheScreenComesToTheFront()
		{
			MelvoVio.ShopEdge.UI.Search search = new MelvoVio.ShopEdge.UI.Search(WhereFrom.None);
			WindowManager.Windows.NewWindow(search);
			try
			{
				new MelvoVio.ShopEdge.OM.ShoppingCart().AddItem(Run(Search("Books", "", "", "0000000104")).ResultItems[0]);
				// Bringing the screen to the front is what refreshes the cart entry (menu 1, item
				// 2) to show the count.
				WindowManager.Windows.ShowWindow("Search");
				Assert.Equal("Cart (1)", search.Menu.MenuItems[1].MenuItems[2].Text);
				Assert.True(search.Menu.MenuItems[1].MenuItems[2].Enabled);
			}
			finally
			{
				search.Close();
			}
		}

		[Fact]
		public void KeysGoToAScreenShownAgain()
		{
			MelvoVio.ShopEdge.UI.Search search = new MelvoVio.ShopEdge.UI.Search(WhereFrom.None);
			WindowManager.Windows.NewWindow(search);
			MelvoVio.ShopEdge.UI.ShoppingCart cart = new MelvoVio.ShopEdge.UI.ShoppingCart(WhereFrom.Search);
			WindowManager.Windows.NewWindow(cart, WhereFrom.Search);
			try
			{
				// As the cart's Escape goes back.
				WindowManager.Windows.ShowWindow("Search", WhereFrom.ShoppingCart);
				Assert.True(search.ContainsFocus);
			}
			finally
			{
				cart.Close();
				search.Close();
			}
		}

		[Fact]
		public void EnterInTheProductTypeBoxKeepsTheType()
		{
			MelvoVio.ShopEdge.UI.Search search = new MelvoVio.ShopEdge.UI.Search(WhereFrom.None);
			WindowManager.Windows.NewWindow(search);
			try
			{
				// The combo is private, so it is taken by reflection.
				ComboBox types = (ComboBox)typeof(MelvoVio.ShopEdge.UI.Search).GetField("comboBoxProductTypeList", BindingFlags.Instance | BindingFlags.NonPublic).GetValue(search);
				object type = types.SelectedValue;
				// Enter as the run loop hands it to the box: WM_KEYDOWN, then WM_CHAR.
				foreach (int msg in new int[] { 0x100, 0x102 })
				{
					Message m = Message.Create(types.Handle, msg, (IntPtr)13, IntPtr.Zero);
					// The message goes first through PreProcessControlMessage, as the run loop
					// sends it. Only a message that is not consumed reaches WndProc, which is
					// called by reflection because it is protected.
					if (types.PreProcessControlMessage(ref m) != PreProcessControlState.MessageProcessed)
						typeof(Control).GetMethod("WndProc", BindingFlags.Instance | BindingFlags.NonPublic).Invoke(types, new object[] { m });
				}
				Assert.NotNull(type);
				Assert.Equal(type, types.SelectedValue);
			}
			finally
			{
				search.Close();
			}
		}

		[Fact]
		public void CartTransferWithAnUnknownItemIsRefused()
		{
			MelvoVio.ShopEdge.OM.ShoppingCart cart = new MelvoVio.ShopEdge.OM.ShoppingCart();
			cart.AddItem(Run(Search("Books", "", "", "0000000104")).ResultItems[0]);
			cart.CreateCart();
			// Replaces the shop's item ID with one the shop does not know, so TransferCart sets
			// ErrorMessage instead of a URL.
			cart.CartItems[0].CartItemID = "U0";
			cart.TransferCart();
			Assert.StartsWith("Amazon system is not available", cart.ErrorMessage);
		}

		[Fact]
		public void CartTotalSkipsUnpricedItemsAndKeepsTwoDecimals()
		{
			MelvoVio.ShopEdge.OM.ShoppingCart cart = new MelvoVio.ShopEdge.OM.ShoppingCart();
			foreach (string price in new[] { "$10.25", "NA", "", "$2.25" })
			{
				ResultItem item = new ResultItem();
				// Each item gets its own product ID (its price text).
				item.AmazonProductId = price;
				item.Price = price;
				cart.AddItem(item);
			}
			// "NA" and "" are skipped: 10.25 + 2.25 = 12.50, shown with two decimals.
			Assert.Equal("$12.50", cart.GetCartTotalPrice());
		}

		[Fact]
		public void ConfigKeepsTheLocalesTypesAndDefaults()
		{
			Assert.Equal(1, Config.PageMenuSize);
			Assert.Equal("salesrank", Products.GetSortFieldList("Books").CurrentSort);
			Config.CurrentLocale = "ca";
			// After the locale changes to "ca", ApplyLocaleSettings reloads the product types and
			// sort fields from Config.xml.
			new Initializer(dir, "Config.xml", "Version.txt").ApplyLocaleSettings();
			Assert.Equal(2, Products.ProductList.Count);
			Assert.Equal(3, Products.GetSortFieldList("Music").Count);
		}

		[Fact]
		public void ExitSavesPreferencesAndTheNextStartRestoresThem()
		{
			// Preferences.xml beside the assembly is backed up and restored in finally, so the
			// saved test values do not reach later tests.
			File.Copy(Path.Combine(dir, "Preferences.xml"), Path.Combine(dir, "Preferences.xml.bak"), true);
			try
			{
				Config.CurrentLocale = "uk";
				Preferences.ProductTypeValue = "Music";
				Preferences.SecondSearchFieldValue = "Elsa Ray";
				Initializer.SavePreferencesToFile();
				// The in-memory values are cleared so the asserts can only pass if the values were
				// read back from the file. LocaleValue comes from CurrentLocale when saving.
				Preferences.LocaleValue = Preferences.ProductTypeValue = Preferences.SecondSearchFieldValue = null;
				new Initializer(dir, "Config.xml", "Version.txt").LoadPreferencesFromFile();
				Assert.Equal("uk", Preferences.LocaleValue);
				Assert.Equal("Music", Preferences.ProductTypeValue);
				Assert.Equal("Elsa Ray", Preferences.SecondSearchFieldValue);
			}
			finally
			{
				File.Copy(Path.Combine(dir, "Preferences.xml.bak"), Path.Combine(dir, "Preferences.xml"), true);
				File.Delete(Path.Combine(dir, "Preferences.xml.bak"));
			}
		}

		[Fact]
		public void ASearchAfterALookupUsesTheNewFields()
		{
			Query query = Search("Books", "", "", "0000000101");
			Run(query);
			// The query built for the ISBN lookup is reused. The 11 results show that it takes the
			// newly saved keyword fields when it runs again.
			Products.SaveState("Books", new[] { "garden", "", "" });
			Assert.Equal(11, Run(query).TotalResults);
		}

		// Controls and menus refuse calls from other threads, as on the phone.
		[Fact]
		public void DetailsShowTheReviewCountAndThePicture()
		{
			// This switch is static and process-wide, so it is turned off again in finally.
			Control.CheckForIllegalCrossThreadCalls = true;
			ItemDetails details = new ItemDetails("0000000101", "Book", WhereFrom.SearchResults);
			try
			{
				details.Show();
				MenuItem reviews = (MenuItem)Field(details, "menuItemReadReviews");
				// The review count arrives asynchronously, so the loop is pumped until the menu
				// text changes.
				Pump(() => reviews.Text == "Read Reviews (7)");
				Assert.Equal("Read Reviews (7)", reviews.Text);
				typeof(ItemDetails).GetField("smallImageUrl", BindingFlags.Instance | BindingFlags.NonPublic).SetValue(details, ServeImage());
				// DisplayImage runs on a non-UI thread, as a download does. With cross-thread
				// checks on, it only succeeds if it hands the picture to the UI thread.
				new Thread(delegate() { typeof(ItemDetails).GetMethod("DisplayImage", BindingFlags.Instance | BindingFlags.NonPublic).Invoke(details, null); }).Start();
				PictureBox picture = (PictureBox)Field(details, "pictureBoxSmallImage");
				// 60x90 shown at 45x68, which is three quarters of each side (67.5 rounded up).
				Pump(() => picture.Width == 45);
				Assert.Equal(new Size(45, 68), picture.Size);
			}
			finally
			{
				Control.CheckForIllegalCrossThreadCalls = false;
				details.Close();
			}
		}

		[Fact]
		public void LargeImageIsShown()
		{
			Control.CheckForIllegalCrossThreadCalls = true;
			ItemViewLargeImage view = new ItemViewLargeImage(new Uri(ServeImage()));
			try
			{
				view.Show();
				PictureBox picture = (PictureBox)Field(view, "pictureBoxLargeImage");
				// The image is fitted to the view height with the aspect kept. For example, a
				// height of 270 gives a width of 270*60/90 = 180.
				Pump(() => picture.Height == view.Height);
				Assert.Equal(new Size(view.Height * 60 / 90, view.Height), picture.Size);
			}
			finally
			{
				Control.CheckForIllegalCrossThreadCalls = false;
				view.Close();
			}
		}

		[Fact]
		public void LargeImageClosedBeforeItsDownloadEnds()
		{
			// Port 1 is not expected to answer. The view is disposed before DisplayImage runs, and
			// the test passes if nothing is thrown.
			ItemViewLargeImage view = new ItemViewLargeImage(new Uri("http://127.0.0.1:1/none.png"));
			view.Dispose();
			// Type.EmptyTypes selects the overload of DisplayImage that takes no arguments.
			typeof(ItemViewLargeImage).GetMethod("DisplayImage", BindingFlags.Instance | BindingFlags.NonPublic, null, Type.EmptyTypes, null).Invoke(view, null);
		}

		[Fact]
		public void HelpLeavesNoMessageHandlerBehind()
		{
			MelvoVio.ShopEdge.UI.Search search = new MelvoVio.ShopEdge.UI.Search(WhereFrom.None);
			WindowManager.Windows.NewWindow(search);
			// The static handler list is counted before Help opens, so any handler that Help
			// leaves registered shows up as a larger count.
			ArrayList handlers = (ArrayList)typeof(ApplicationEx).GetField("handlers", BindingFlags.Static | BindingFlags.NonPublic).GetValue(null);
			int count = handlers.Count;
			// A WinForms timer ticks on the UI thread, so it can close any open Help form from
			// inside a message loop the click may run. The Invoke can then return.
			System.Windows.Forms.Timer done = new System.Windows.Forms.Timer();
			done.Interval = 300;
			done.Tick += delegate { foreach (Form form in new ArrayList(Application.OpenForms)) if (form is MelvoVio.ShopEdge.UI.Help) form.Close(); };
			done.Start();
			try
			{
				typeof(MelvoVio.ShopEdge.UI.Search).GetMethod("MenuItemHelp_Click", BindingFlags.Instance | BindingFlags.NonPublic).Invoke(search, new object[] { null, EventArgs.Empty });
				Assert.Equal(count, handlers.Count);
			}
			finally
			{
				done.Stop();
				search.Close();
			}
		}
	}
}
