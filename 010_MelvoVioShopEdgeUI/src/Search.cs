/*
 * Main search form: a product-type combo box decides which labelled search fields (up to three)
 * and which sort options are shown, both fetched from Products for the key held in
 * searchProductTypeName. Searching (Search menu or Enter) validates the fields, stores them in
 * Products and Preferences, builds a Query and shows it in a SearchResults window through
 * WindowManager, reusing that window when it exists. The form registers itself as a message filter
 * so close and hibernate messages save the current search. A locale change reloads configuration
 * and product types, restores preferences where the saved product type still exists, and clears
 * the cart. BuildUI reads the combo box selection, so LoadProductTypes must bind the list before
 * BuildUI runs.
 */
using System;
using System.Drawing;
using System.Collections;
using System.Windows.Forms;
using System.Reflection;
using System.IO;
using System.Text.RegularExpressions;

using MelvoVio.ShopEdge.OM;

namespace MelvoVio.ShopEdge.UI
{
	/// <summary>
	/// This is the main form for ShopEdge
	/// </summary>
	public class Search : Form, IMessageFilter
	{
		#region Publicly exposed properties
		/// <summary>
		/// Set by the constructor and open to callers; nothing in this class reads it.
		/// </summary>
		public WhereFrom BackPage
		{
			get{ return backPage; }
			set{ backPage = value; }
		}

		/// <summary>
		/// Holds the ProductKey of the combo box selection as of the last BuildUI call, and is null
		/// before that. SaveSearchState, GotoSearchPage and the sort handlers all key their
		/// Products calls on it.
		/// </summary>
		public string SearchProductTypeName
		{
			get{ return searchProductTypeName; }
		}
		#endregion

		#region Constructor

		/// <summary>
		/// The progress panel is created and parented before InitializeComponent and stays hidden
		/// until ShowProgressBar runs.
		/// </summary>
		public Search(WhereFrom backPage) 
		{
			// Set up the progress bar panel first
			progressBarPanel = new ProgressBarPanel(100, 10000);
			// These bounds cover the whole client area (ClientSize is 170x172), so when shown the
			// panel lies over every search control.
			progressBarPanel.Bounds = new Rectangle(0, 0, 172, 220);
			progressBarPanel.Title = "Checking for updates...";
			progressBarPanel.Parent = this;
			progressBarPanel.Visible = false;
			progressBarPanel.BringToFront();
			ApplicationEx.DoEvents();

			InitializeComponent();
			this.backPage = backPage;
			this.Text = "ShopEdge";

			// From here on, PreFilterMessage receives platform messages for this form.
			ApplicationEx.AddMessageHandler(this);
		}

		#endregion

		#region Public functions

		/// <summary>
		/// Special event handler to catch close messages from the platform
		/// </summary>
		public bool PreFilterMessage(ref Microsoft.WindowsCE.Forms.Message m) 
		{
			// Message ids that match neither case below fall through the switch and are ignored.
			WindowMessage id = (WindowMessage) m.Msg;         
			switch(id)
			{
				// Search state and preferences are updated only when ValidateUI passes (it may
				// show a message box if all fields are blank), but the preferences file is written
				// either way, so the last saved values still persist.
				case WindowMessage.WM_CLOSE:
                    if (this.ValidateUI())
                    {
                        this.SaveSearchState();
                        this.SavePreferences();
                    }
					Initializer.SavePreferencesToFile();
					break;
                // On hibernate the values are kept in memory only; no file is written here.
                case WindowMessage.WM_HIBERNATE:
                    if (this.ValidateUI())
                    {
                        this.SaveSearchState();
                        this.SavePreferences();
                    }
                    break;
			}
			// Returning false passes the message on to normal processing, so the window still
			// closes.
			return false;
		}

		/// <summary>
		/// Resets the activities of searching and loads the page again
		/// </summary>
		public void Reset() 
		{
			// Products.Reset runs before LoadSortUI so the rebuilt sort menu reflects the reset
			// state; the fields are then cleared and focus returns to the first one.
			try
			{
				Products.Reset();
				this.LoadSortUI();
				textBoxSearchField1.Text = "";
				textBoxSearchField2.Text = "";
				textBoxSearchField3.Text = "";
				textBoxSearchField1.Focus();
			}
			catch(Exception)
			{
				MessageBox.Show(Config.OperationErrorMessage, Config.ApplicationName);
			}
		}

		#endregion


		#region Windows Form Designer generated code

		/// <summary>
		/// Only forwards to the base class; the message handler registered in the constructor is
		/// not touched here.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			base.Dispose( disposing );
		}

		/// <summary>
		/// Builds a two-entry main menu, Search plus a Menu submenu. Each text box sits inside a
		/// dark panel one pixel larger on every side (box at 81,73 sized 81x22, panel at 80,72
		/// sized 83x24), which draws its border. The label texts are only initial values that
		/// LoadSearchUI replaces. The three text boxes and the form share Search_KeyPress, so Enter
		/// starts a search from any of them.
		/// </summary>
		private void InitializeComponent()
		{
			this.menuAmazon = new MainMenu();
			this.menuSearch = new MenuItem();
			this.menuLeft = new MenuItem();
			this.menuSort = new MenuItem();
			this.menuItemSeparatorOne = new MenuItem();
			this.menuCart = new MenuItem();
			this.menuItemSeparatorTwo = new MenuItem();
			this.menuItemMovieTimes = new MenuItem();
			this.menuItem1 = new MenuItem();
			this.menuItemChangeLocale = new MenuItem();
			this.menuItemUS = new MenuItem();
			this.menuItemUK = new MenuItem();
			this.menuItemCA = new MenuItem();
			this.menuSystemUpdate = new MenuItem();
			this.menuItemHelp = new MenuItem();
			this.menuItemAbout = new MenuItem();
			this.menuItem5 = new MenuItem();
			this.menuExit = new MenuItem();	
			this.panelSearch = new Panel();
			this.comboBoxProductTypeList = new ComboBox();
			this.textBoxSearchField1 = new TextBox();
			this.textBoxSearchField2 = new TextBox();
			this.textBoxSearchField3 = new TextBox();
			this.panelSearchFieldTwo = new Panel();
			this.panelSearchFieldOne = new Panel();
			this.panelSearchFieldThree = new Panel();
			this.panelRuler = new Panel();
			this.panelTop = new Panel();
			this.labelTop = new Label();
			this.labelSearchField1 = new Label();
			this.labelSearchField2 = new Label();
			this.labelSearchField3 = new Label();
			this.panelComboBox = new Panel();

			// 
			// menuAmazon
			//
			this.menuAmazon.MenuItems.Add(this.menuSearch);
			this.menuAmazon.MenuItems.Add(this.menuLeft);

			// 
			// menuSearch
			//
			this.menuSearch.Text = "Search";
			this.menuSearch.Click += new System.EventHandler(this.MenuSearch_Click);

			// 
			// menuLeft
			//
			this.menuLeft.MenuItems.Add(this.menuSort);
			this.menuLeft.MenuItems.Add(this.menuItemSeparatorOne);
			this.menuLeft.MenuItems.Add(this.menuCart);
			this.menuLeft.MenuItems.Add(this.menuItemSeparatorTwo);
			this.menuLeft.MenuItems.Add(this.menuItemMovieTimes);
			this.menuLeft.MenuItems.Add(this.menuItem1);
			this.menuLeft.MenuItems.Add(this.menuItemChangeLocale);
			this.menuLeft.MenuItems.Add(this.menuSystemUpdate);
			this.menuLeft.MenuItems.Add(this.menuItemHelp);
			this.menuLeft.MenuItems.Add(this.menuItemAbout);
			this.menuLeft.MenuItems.Add(this.menuItem5);
			this.menuLeft.MenuItems.Add(this.menuExit);
			this.menuLeft.Text = "Menu";
			
			//
			// menuSort
			//
			this.menuSort.Text = "Sort By";

			//
			// menuItemSeparatorOne
			//
			this.menuItemSeparatorOne.Text = "-";

			// 
			// menuCart
			//
			this.menuCart.Text = "Cart";
			this.menuCart.Click += new System.EventHandler(this.MenuCart_Click);

			//
			// menuItemSeparatorTwo
			//
			this.menuItemSeparatorTwo.Text = "-";

			//
			// menuItemMovieTimes
			//
			this.menuItemMovieTimes.Text = "Movie ShowTimes";
			this.menuItemMovieTimes.Click += new System.EventHandler(this.MenuItemMovieTimes_Click);

			//
			// menuItem1
			//
			this.menuItem1.Text = "-";


		    //
            // menuItemChangeLocale
            //
		    this.menuItemChangeLocale.MenuItems.Add(this.menuItemUS);
		    this.menuItemChangeLocale.MenuItems.Add(this.menuItemUK);
            this.menuItemChangeLocale.MenuItems.Add(this.menuItemCA);
            this.menuItemChangeLocale.Text = "Select Locale";

            //
            // menuItemUS
            //
            this.menuItemUS.Text = "United States";
            this.menuItemUS.Click += new System.EventHandler(this.MenuItemLocaleChange_Click);

            //
            // menuItemUK
            //
            this.menuItemUK.Text = "United Kingdom";
            this.menuItemUK.Click += new System.EventHandler(this.MenuItemLocaleChange_Click);

            //
            // menuItemCA
            //
            this.menuItemCA.Text = "Canada";
            this.menuItemCA.Click += new System.EventHandler(this.MenuItemLocaleChange_Click);

			// 
			// menuSystemUpdate
			//
			this.menuSystemUpdate.Text = "Updates";
			this.menuSystemUpdate.Click += new System.EventHandler(this.MenuSystemUpdate_Click);

			//
			// menuItemHelp
			//
			this.menuItemHelp.Text = "Help";
			this.menuItemHelp.Click += new System.EventHandler(this.MenuItemHelp_Click);

			// 
			// menuItemAbout
			//
			this.menuItemAbout.Text = "About";
			this.menuItemAbout.Click += new System.EventHandler(this.MenuItemAbout_Click);

			//
			// menuItem5
			//
			this.menuItem5.Text = "-";

			// 
			// menuExit
			//
			this.menuExit.Text = "Exit";
			this.menuExit.Click += new System.EventHandler(this.MenuExit_Click);
			
			// 
			// panelSearch
			//
			this.panelSearch.BackColor = Color.FromArgb(254, 246, 216);
			this.panelSearch.Controls.Add(this.comboBoxProductTypeList);
			this.panelSearch.Controls.Add(this.textBoxSearchField1);
			this.panelSearch.Controls.Add(this.textBoxSearchField2);
			this.panelSearch.Controls.Add(this.textBoxSearchField3);
			this.panelSearch.Controls.Add(this.panelSearchFieldTwo);
			this.panelSearch.Controls.Add(this.panelSearchFieldOne);
			this.panelSearch.Controls.Add(this.panelSearchFieldThree);
			this.panelSearch.Controls.Add(this.panelRuler);
			this.panelSearch.Controls.Add(this.panelTop);
			this.panelSearch.Controls.Add(this.labelSearchField1);
			this.panelSearch.Controls.Add(this.labelSearchField2);
			this.panelSearch.Controls.Add(this.labelSearchField3);
			this.panelSearch.Controls.Add(this.panelComboBox);
			this.panelSearch.Size = new System.Drawing.Size(176, 176);

			// 
			// comboBoxProductTypeList
			//
			this.comboBoxProductTypeList.DropDownStyle = ComboBoxStyle.DropDownList;
			this.comboBoxProductTypeList.Font = new Font("Nina", 9.0f, FontStyle.Bold);
			this.comboBoxProductTypeList.Location = new Point(7, 33);
			this.comboBoxProductTypeList.Size = new Size(158, 22);
			this.comboBoxProductTypeList.SelectedValueChanged += new EventHandler(this.ComboBoxProductTypeList_SelectedValueChanged);

			// 
			// textBoxSearchField1
			//
			this.textBoxSearchField1.BackColor = System.Drawing.SystemColors.Window;
			this.textBoxSearchField1.Font = new Font("Nina", 9.0f, FontStyle.Regular);
			this.textBoxSearchField1.Location = new Point(81, 73);
			this.textBoxSearchField1.Size = new Size(81, 22);
			this.textBoxSearchField1.Text = "";
			this.textBoxSearchField1.KeyPress += new KeyPressEventHandler(this.Search_KeyPress);
			
			// 
			// textBoxSearchField2
			//
			this.textBoxSearchField2.BackColor = System.Drawing.SystemColors.Window;
			this.textBoxSearchField2.Font = new Font("Nina", 9.0f, FontStyle.Regular);
			this.textBoxSearchField2.Location = new Point(81, 105);
			this.textBoxSearchField2.Size = new Size(81, 22);
			this.textBoxSearchField2.Text = "";
			this.textBoxSearchField2.KeyPress += new KeyPressEventHandler(this.Search_KeyPress);

			// 
			// textBoxSearchField3
			//
			this.textBoxSearchField3.BackColor = System.Drawing.SystemColors.Window;
			this.textBoxSearchField3.Font = new Font("Nina", 9.0f, FontStyle.Regular);
			this.textBoxSearchField3.Location = new Point(81, 137);
			this.textBoxSearchField3.Size = new Size(81, 22);
			this.textBoxSearchField3.Text = "";
			this.textBoxSearchField3.KeyPress += new KeyPressEventHandler(this.Search_KeyPress);

			//
			// panelSearchFieldTwo
			//
			this.panelSearchFieldTwo.BackColor = Color.FromArgb(64, 64, 64);
			this.panelSearchFieldTwo.Location = new Point(80, 104);
			this.panelSearchFieldTwo.Size = new Size(83, 24);

			// 
			// panelSearchFieldOne
			//
			this.panelSearchFieldOne.BackColor = Color.FromArgb(64, 64, 64);
			this.panelSearchFieldOne.Location = new Point(80, 72);
			this.panelSearchFieldOne.Size = new Size(83, 24);

			// 
			// panelSearchFieldThree
			//
			this.panelSearchFieldThree.BackColor = Color.FromArgb(64, 64, 64);
			this.panelSearchFieldThree.Location = new Point(80, 136);
			this.panelSearchFieldThree.Size = new Size(83, 24);
			
			// 
			// panelRuler
			//
			this.panelRuler.BackColor = Color.Black;
			this.panelRuler.Location = new Point(0, 22);
			this.panelRuler.Size = new Size(176, 1);

			// 
			// panelTop
			//
			this.panelTop.BackColor = Color.FromArgb(255, 204, 0);
			this.panelTop.Controls.Add(this.labelTop);
			this.panelTop.Size = new Size(176, 22);

			// 
			// labelTop
			//
			this.labelTop.Font = new Font("Nina", 9.75f, FontStyle.Bold);
			this.labelTop.Location = new Point(6, 4);
			this.labelTop.Size = new Size(170, 22);
			this.labelTop.Text = "Search Amazon";

			// 
			// labelSearchField1
			//
			this.labelSearchField1.Font = new Font("Nina", 9.0f, FontStyle.Bold);
			this.labelSearchField1.ForeColor = Color.FromArgb(153, 0, 0);
			this.labelSearchField1.Location = new Point(6, 76);
			this.labelSearchField1.Size = new Size(72, 22);
			this.labelSearchField1.Text = "ISBN:";
			this.labelSearchField1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;

			// 
			// labelSearchField2
			//
			this.labelSearchField2.Font = new Font("Nina", 9.0f, FontStyle.Bold);
			this.labelSearchField2.ForeColor = Color.FromArgb(153, 0, 0);
			this.labelSearchField2.Location = new Point(6, 108);
			this.labelSearchField2.Size = new Size(72, 22);
			this.labelSearchField2.Text = "Title:";
			this.labelSearchField2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			
			// 
			// labelSearchField3
			//
			this.labelSearchField3.Font = new Font("Nina", 9.0f, FontStyle.Bold);
			this.labelSearchField3.ForeColor = Color.FromArgb(153, 0, 0);
			this.labelSearchField3.Location = new Point(6, 140);
			this.labelSearchField3.Size = new Size(72, 22);
			this.labelSearchField3.Text = "Author:";
			this.labelSearchField3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;

			//
			// panelComboBox
			//
			this.panelComboBox.BackColor = Color.FromArgb(64, 64, 64);
			this.panelComboBox.Location = new Point(6, 32);
			this.panelComboBox.Size = new Size(160, 24);

			// 
			// Search
			//
			this.BackColor = Color.FromArgb(254, 246, 216);
			this.ClientSize = new Size(170, 172);
			this.Controls.Add(this.panelSearch);
			this.Menu = this.menuAmazon;
			this.Text = "ShopEdge";
			this.GotFocus += new System.EventHandler(this.Search_GotFocus);
			this.KeyPress += new KeyPressEventHandler(this.Search_KeyPress);
			this.Load += new EventHandler(Search_Load);
		}

		#endregion

		#region Event Handlers

		/// <summary>
		/// Product types are bound first so the combo box has a selection. The first Load restores
		/// saved preferences (LoadPreferences calls BuildUI itself); any later Load only rebuilds
		/// the fields. Focus and selection then let typing replace the text.
		/// </summary>
		private void Search_Load(object sender, EventArgs e) 
		{

			try
			{
				this.LoadProductTypes();

                if (!isLoadPreferenceCalled)
                {
                    isLoadPreferenceCalled = true;
                    this.LoadPreferences();
                }
                else
                {
                    this.BuildUI();
                }

				this.textBoxSearchField1.Focus();
				this.HighlightText();
			}
			catch(Exception)
			{
				MessageBox.Show(Config.OperationErrorMessage, Config.ApplicationName);
			}
		}
		/// <summary>
		/// This method handles the click event on the "Cart" menu item
		/// </summary>
		private void MenuCart_Click(object sender, EventArgs e)
		{
			try
			{
				// An existing cart window is reused: its back page is reset to Search, it is shown
				// and rebuilt. Otherwise a new cart window is created with Search as its back
				// page.
				if (WindowManager.Windows.DoesWindowExist("ShoppingCart"))
				{
					((ShoppingCart)WindowManager.Windows.GetWindow("ShoppingCart")).BackPage = WhereFrom.Search;

					WindowManager.Windows.ShowWindow("ShoppingCart", WhereFrom.Search);
					((ShoppingCart)WindowManager.Windows.GetWindow("ShoppingCart")).BuildPage();
				}
				else
				{
					WindowManager.Windows.NewWindow(new ShoppingCart(WhereFrom.Search), WhereFrom.Search);
				}
			}
			catch(Exception)
			{
				MessageBox.Show(Config.OperationErrorMessage, Config.ApplicationName);
			}
		}

		/// <summary>
		/// The clicked item's text is passed as the sort field name. The check marks then act like
		/// radio buttons, and SavePreferences later reads the checked item's text.
		/// </summary>
		private void MenuSortItems_Click(object sender, EventArgs e)
		{

			try
			{
				MenuItem clickedMenu = (MenuItem)sender;
				// If SetSortOrder throws, the check marks are left as they were.
				Products.SetSortOrder(searchProductTypeName, clickedMenu.Text);
				
				foreach(System.Windows.Forms.MenuItem menu in this.menuSort.MenuItems)
				{
					menu.Checked = false;
				}

				clickedMenu.Checked = true;
			}
			catch(Exception)
			{
				MessageBox.Show(Config.OperationErrorMessage, Config.ApplicationName);
			}
		}

		/// <summary>
		/// Writes the preferences last stored in Preferences to file and exits; any exception is
		/// dropped without a message.
		/// </summary>
		private void MenuExit_Click(object sender, EventArgs e)
		{
			try
			{
				ApplicationEx.DoEvents();
				Initializer.SavePreferencesToFile();
				ApplicationEx.Exit();
			}
			catch(System.Exception)
			{

			}
		}

		private void MenuSearch_Click(object sender, EventArgs e) 
		{
			try
			{
				ApplicationEx.DoEvents();
				this.GotoSearchPage();
			}
			catch(Exception)
			{
				MessageBox.Show(Config.OperationErrorMessage, Config.ApplicationName);
			}
		}

		/// <summary>
		/// The current entries are saved before BuildUI switches searchProductTypeName, so each
		/// product type keeps its own field values.
		/// </summary>
		private void ComboBoxProductTypeList_SelectedValueChanged(object sender, EventArgs e) 
		{
			try
			{
					// At this point searchProductTypeName still holds the previously selected
					// type, so the values are stored under that type.
					SaveSearchState();
					this.BuildUI();
			}
			catch(Exception)
			{
				MessageBox.Show(Config.OperationErrorMessage, Config.ApplicationName);
			}
		}

		private void Search_KeyPress(object sender, KeyPressEventArgs e) 
		{
			try
			{
				// Enter arrives as '\r'. A search starts only while the Search menu is enabled; it
				// is disabled during a locale change and while the progress bar shows, so Enter is
				// ignored then.
				if (e.KeyChar == '\r')
				{
					e.Handled = true; //Prevent the Beep
					if(this.menuSearch.Enabled)
					{
						this.GotoSearchPage();
					}
				}
			}
			catch(Exception)
			{
				MessageBox.Show(Config.OperationErrorMessage, Config.ApplicationName);
			}
		}

		private void Search_GotFocus(object sender, EventArgs e) 
		{
			try
			{
				// Refreshes the cart entry whenever the form gains focus, for example a count of 3
				// gives "Cart (3)" and enabled, and 0 gives a disabled "Cart (0)".
				if (Config.ShoppingCartItemCount > 0)
				{
					this.menuCart.Text = "Cart (" + Config.ShoppingCartItemCount.ToString() + ")";
					this.menuCart.Enabled = true;
				}
				else
				{
					this.menuCart.Text = "Cart (0)";
					this.menuCart.Enabled = false;
				}
			}
			catch(Exception)
			{
				MessageBox.Show(Config.OperationErrorMessage, Config.ApplicationName);
			}
		}

        /// <summary>
        /// To handle the showing of new window to handle Movie ShowTime search.
        /// </summary>
	    private void MenuItemMovieTimes_Click(object sender, EventArgs e)
	    {
            try
            {
                ApplicationEx.DoEvents();

                // The dialog is modal, and it is disposed once it closes.
                MovieShowTime movies = new MovieShowTime();
                movies.ShowDialog();
                movies.Dispose();
            }
            catch (Exception)
            {
                MessageBox.Show(Config.OperationErrorMessage, Config.ApplicationName);
            }
	    }

        
		/// <summary>
		/// This method handles the user triggered request to check if there is a newer 
		/// version of the application and its resources are available for download.
		/// </summary>
		private void MenuSystemUpdate_Click(object sender, EventArgs e)
		{
			// An application update takes precedence over a configuration update and needs the
			// user's consent; a configuration update is applied without asking. The cursor is
			// reset in every branch and again in finally.
			try
			{
				// Set the mouse pointer to wait cursor
				Cursor.Current = Cursors.WaitCursor;
				ApplicationEx.DoEvents();
				Updater updater = new Updater();
				updater.Initialize();

				if (updater.NewApplicationAvailable)
				{
					Cursor.Current = Cursors.Default;
					DialogResult result = MessageBox.Show("You are running an old version " +
						"of ShopEdge. Do you want free upgrade to the latest version of ShopEdge?",
						Config.ApplicationName, MessageBoxButtons.YesNo, MessageBoxIcon.Question,
						MessageBoxDefaultButton.Button1);
					if (result == DialogResult.Yes)
					{
						updater.OnlineApplicationUpdate();
					}
				}
				else if (updater.NewConfigAvailable)
				{
					updater.OnlineConfigUpdate();
					Cursor.Current = Cursors.Default;
					MessageBox.Show("The update completed successfully. ShopEdge is now up-to-date.",
						Config.ApplicationName);
				}
				else
				{
					Cursor.Current = Cursors.Default;
					MessageBox.Show("You are running the latest version of ShopEdge.",
						Config.ApplicationName);
				}
			}
			catch(Exception)
			{
				Cursor.Current = Cursors.Default;
                MessageBox.Show(Config.OperationErrorMessage, Config.ApplicationName); 
			}
			finally
			{
				// Set the mouse pointer to default cursor
				Cursor.Current = Cursors.Default;
			}
		}

		/// <summary>
		/// This method shows the version information about the application.
		/// </summary>
		private void MenuItemAbout_Click(object sender, EventArgs e)
		{
			try
			{
				// Modal About dialog, disposed after it closes.
				About aboutPage = new About();
				aboutPage.ShowDialog();
				aboutPage.Dispose();
			}
			catch(Exception)
			{
				MessageBox.Show(Config.OperationErrorMessage, Config.ApplicationName);
			}
		}

        /// <summary>
        /// This method changes the locale setting of the application.
        /// </summary>
        private void MenuItemLocaleChange_Click(object sender, EventArgs e)
        {
            // The sender's text selects the locale, and clicking the already checked locale does
            // nothing. Both menus stay disabled until ChangeLocale enables them again.
            MenuItem newMenu = (MenuItem)sender;
            string localeName = newMenu.Text;
            if (!newMenu.Checked)
            {
                this.menuSearch.Enabled = false;
                this.menuLeft.Enabled = false;
                ApplicationEx.DoEvents();
                Cursor.Current = Cursors.WaitCursor;
                // Saving first means the current choices survive Products.Reset and can be
                // restored by ChangeLocale.
                this.SavePreferences();                         // Save preferences before change
                Products.Reset();
                // Text that matches no case leaves Config.CurrentLocale unchanged, but the rest of
                // the switch-over still runs.
                switch (localeName)
                {
                    case "United States":
                        this.menuItemUS.Checked = true;
                        this.menuItemUK.Checked = false;
                        this.menuItemCA.Checked = false;
                        // Movie showtimes stay enabled only for the United States locale.
                        this.menuItemMovieTimes.Enabled = true;
                        Config.CurrentLocale = "us";
                        break;
                    case "United Kingdom":
                        this.menuItemUK.Checked = true;
                        this.menuItemUS.Checked = false;
                        this.menuItemCA.Checked = false;
                        this.menuItemMovieTimes.Enabled = false;
                        Config.CurrentLocale = "uk";
                        break;
                    case "Canada":
                        this.menuItemCA.Checked = true;
                        this.menuItemUS.Checked = false;
                        this.menuItemUK.Checked = false;
                        this.menuItemMovieTimes.Enabled = false;
                        Config.CurrentLocale = "ca";
                        break;
                }
                // Called after Config.CurrentLocale is set, so the service URL follows the new
                // locale.
                Query.SetServiceUrl();
                this.ChangeLocale();
            }
        }

		
		#endregion		

		#region Private functions

		/// <summary>
		/// Overlays the form, disables both menus so no new search can start, starts the bar and
		/// shows a factoid title and text.
		/// </summary>
		private void ShowProgressBar()
		{
			progressBarPanel.Visible = true;
			progressBarPanel.BringToFront();
			this.menuSearch.Enabled = false;
			this.menuLeft.Enabled = false;

			// Start the progress bar
			progressBarPanel.Start();

			// Show the title and short description
			Factoid factoid = MelvoVio.ShopEdge.OM.Factoids.GetFact();
			progressBarPanel.MessageTitle = factoid.Title;
			progressBarPanel.MessageBody = factoid.Fact;
			
			ApplicationEx.DoEvents();
		}
		
		/// <summary>
		/// Reverses ShowProgressBar. The (sender, e) signature fits EventHandler, and the overload
		/// below calls it with nulls.
		/// </summary>
		private void HideProgressBar(object sender, System.EventArgs e)
		{
			progressBarPanel.Stop();
			progressBarPanel.Visible = false;
			progressBarPanel.SendToBack();
			this.menuLeft.Enabled = true;
			this.menuSearch.Enabled = true;

			ApplicationEx.DoEvents();
		}

		private void HideProgressBar()
		{
			this.HideProgressBar(null, null);
		}


		/// <summary>
		/// Validate the UI and values entered for searching
		/// </summary>
		private void GotoSearchPage()
		{
			// Nothing happens if validation fails. Products.GetQuery receives only the product
			// type key, so the values saved by SaveSearchState just before are the only entries
			// this form passes on.
			if (ValidateUI())
			{
				SaveSearchState();
				SavePreferences();

				// Call the search results page with the search criteria
				Query query = Products.GetQuery(searchProductTypeName);

				// An existing results window gets the new query and is rebuilt before it is shown;
				// otherwise a new one is created with Search as its back page.
				if (WindowManager.Windows.DoesWindowExist("SearchResults"))
				{
                    ((SearchResults)WindowManager.Windows.GetWindow("SearchResults")).Query = query;
                    ((SearchResults)WindowManager.Windows.GetWindow("SearchResults")).BuildPage();
                    WindowManager.Windows.ShowWindow("SearchResults", WhereFrom.Search);
					
				}
				else
				{
					WindowManager.Windows.NewWindow(new SearchResults(WhereFrom.Search, query), WhereFrom.Search);
				}

                
			}
		}

		private bool ValidateUI() 
		{
			// At least one field must be non-blank, so three fields of only spaces fail.
			if(textBoxSearchField1.Text.Trim().Length == 0 && textBoxSearchField2.Text.Trim().Length == 0 && textBoxSearchField3.Text.Trim().Length == 0)
			{
				MessageBox.Show("You have not entered any search details. Enter search details.", Config.ApplicationName);
				return false;
			}
				
			//Validate email address
			if(labelSearchField1.Text.Equals("Email Id:"))
			{
				// Trimming is written back to the box, so saved state and preferences get the
				// trimmed text.
				this.textBoxSearchField1.Text = this.textBoxSearchField1.Text.Trim();//removing the blank spaces
				string input = this.textBoxSearchField1.Text;
				string regStr = @"^[A-Za-z0-9_.-]*[@][A-Za-z0-9_.-]*[.][A-Za-z]+$";
				Regex r = new Regex(regStr);
				try
				{
					// The pattern is anchored with ^ and $, so it matches the whole input at most
					// once. A regex exception falls through to the error message below.
					MatchCollection mc = r.Matches(input);
					foreach (Match m in mc)
					{
						if (m.Value.Equals(input.Trim()))
						{
							return true;
						}
					}
			
				}
				catch (System.Exception)
				{
				}
				MessageBox.Show("You have entered an invalid email address. Please enter a valid email and try again.");
				return false;
			}

			// Written back so the values later saved to Products and Preferences are trimmed.
			this.textBoxSearchField1.Text = this.textBoxSearchField1.Text.Trim();//removing the blank spaces
			this.textBoxSearchField2.Text = this.textBoxSearchField2.Text.Trim();//removing the blank spaces
			this.textBoxSearchField3.Text = this.textBoxSearchField3.Text.Trim();//removing the blank spaces
			return true;
		}


		private void BuildUI() 
		{
			// SelectedValue is the ProductKey through ValueMember. It is set first because both
			// loaders below read it.
			searchProductTypeName = comboBoxProductTypeList.SelectedValue.ToString();
			this.LoadSearchUI();
			this.LoadSortUI();
		}
		
		private void LoadProductTypes() 
		{
			// Detaching the handler keeps the rebinding and the SelectedIndex change from calling
			// SaveSearchState and BuildUI halfway through the rebuild.
			this.comboBoxProductTypeList.SelectedValueChanged -= new EventHandler(ComboBoxProductTypeList_SelectedValueChanged);
			UIProducts.ProductList.Clear();
			// Clearing DataSource before refilling makes the combo box bind the refreshed list
			// again. Setting SelectedIndex to 0 requires at least one product in that list.
			this.comboBoxProductTypeList.DataSource = null;
			UIProducts.CreateProductList();
			this.comboBoxProductTypeList.DataSource = UIProducts.ProductList;
			this.comboBoxProductTypeList.DisplayMember = "ProductName";
			this.comboBoxProductTypeList.ValueMember = "ProductKey";
			this.comboBoxProductTypeList.SelectedIndex = 0;
			this.comboBoxProductTypeList.SelectedValueChanged += new EventHandler(ComboBoxProductTypeList_SelectedValueChanged);
		}

		private void LoadSortUI()
		{
			this.menuSort.MenuItems.Clear();
			// Rebuilt from scratch for the current product type, with every item routed to
			// MenuSortItems_Click.
			MenuBuilder.BuildMenu(this.menuSort, new SubMenuEventHandler(this.MenuSortItems_Click), Products.GetSortFieldList(searchProductTypeName));

			// An empty list disables Sort By, and SavePreferences reads that as "no sort field".
			if (this.menuSort.MenuItems.Count.Equals(0))
			{ 
				 this.menuSort.Enabled = false;
				 return;
			}

			this.menuSort.Enabled = true;
		}

		private void LoadSearchUI()
		{
			// Each slot shows DisplayName plus ":" and the KeyValue, with null shown as "". With a
			// count of 2, slots one and two are shown and slot three is hidden and cleared. Fields
			// past the third are not shown.
			SearchFieldList searchFields = Products.GetSearchFieldList(searchProductTypeName);
            if (searchFields.Count > 0)
            {
                this.labelSearchField1.Text = searchFields[0].DisplayName + ":";
                this.textBoxSearchField1.Text = (searchFields[0].KeyValue == null ? "" : searchFields[0].KeyValue);
                this.labelSearchField1.Visible = true;
                this.textBoxSearchField1.Visible = true;
                this.panelSearchFieldOne.Visible = true;
            }
		    else
            {
                this.labelSearchField1.Visible = false;
                this.textBoxSearchField1.Visible = false;
                this.textBoxSearchField1.Text = "";
                this.labelSearchField2.Visible = false;
                this.textBoxSearchField2.Visible = false;
                this.textBoxSearchField2.Text = "";
                this.labelSearchField3.Visible = false;
                this.textBoxSearchField3.Visible = false;
                this.textBoxSearchField3.Text = "";
                this.panelSearchFieldOne.Visible = false;
                this.panelSearchFieldTwo.Visible = false;
                this.panelSearchFieldThree.Visible = false;
            }
            
            if (searchFields.Count > 1)
            {
                this.labelSearchField2.Text = searchFields[1].DisplayName + ":";
                this.textBoxSearchField2.Text = (searchFields[1].KeyValue == null ? "" : searchFields[1].KeyValue);
                this.labelSearchField2.Visible = true;
                this.textBoxSearchField2.Visible = true;
                this.panelSearchFieldTwo.Visible = true;
            }
		    else
            {
                this.labelSearchField2.Visible = false;
                this.textBoxSearchField2.Visible = false;
                this.textBoxSearchField2.Text = "";
                this.labelSearchField3.Visible = false;
                this.textBoxSearchField3.Visible = false;
                this.textBoxSearchField3.Text = "";
                this.panelSearchFieldTwo.Visible = false;
                this.panelSearchFieldThree.Visible = false;
            }

            if (searchFields.Count > 2)
            {
                this.labelSearchField3.Text = searchFields[2].DisplayName + ":";
                this.textBoxSearchField3.Text = (searchFields[2].KeyValue == null ? "" : searchFields[2].KeyValue);
                this.labelSearchField3.Visible = true;
                this.textBoxSearchField3.Visible = true;
                this.panelSearchFieldThree.Visible = true;
            }
		    else
            {
                this.labelSearchField3.Visible = false;
                this.textBoxSearchField3.Visible = false;
                this.textBoxSearchField3.Text = "";
                this.panelSearchFieldThree.Visible = false;
            }



		}
		private void SaveSearchState()
		{
			// All three boxes are stored, including hidden ones, which LoadSearchUI has blanked.
			string[] fieldsValue = {this.textBoxSearchField1.Text.Trim(),
						 this.textBoxSearchField2.Text.Trim(),
						 this.textBoxSearchField3.Text.Trim()};
			Products.SaveState(this.SearchProductTypeName, fieldsValue);
		}

		/// <summary>
		/// Re-reads Config.xml and Version.txt from the running assembly's folder and applies the
		/// locale settings, then rebinds the product types and rebuilds the fields and sort menu.
		/// </summary>
		private void Configure()
		{
			string folderPath = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location);
			Initializer initializer = new Initializer(folderPath, "Config.xml", "Version.txt");
			initializer.ApplyLocaleSettings();
			this.comboBoxProductTypeList.SelectedIndex = 0;
			this.LoadProductTypes();
			this.BuildUI();
			this.textBoxSearchField1.Focus();
		}

		private void LoadPreferences()
		{


			// Counts up to the position of the saved product key. If the key is missing,
			// itemPosition ends equal to the list count, for example 4 in a list of 4.
			int itemPosition = 0;
			foreach(UIProduct uiProduct in UIProducts.ProductList)
			{
				if(uiProduct.ProductKey.Equals(Preferences.ProductTypeValue))
					break;
				itemPosition++;
			}

			// In that missing case the first product is selected. The selection handler is
			// attached here, so a changed index also saves state and calls BuildUI.
			this.comboBoxProductTypeList.SelectedIndex = itemPosition < UIProducts.ProductList.Count ? itemPosition : 0;

			// The saved sort field is applied only if it exists in that type's sort list.
			foreach(SortField sortField in Products.GetSortFieldList(Preferences.ProductTypeValue))
			{
				if(sortField.DisplayName.Equals(Preferences.SortFieldValue))
				{
					Products.SetSortOrder(Preferences.ProductTypeValue, Preferences.SortFieldValue);
					break;
				}

			}
			
			// Rebuilds the fields and sort menu for the selected type, filling the boxes with the
			// KeyValue entries from Products.
			this.BuildUI();

			// Assigned after BuildUI, so the saved preference text replaces the KeyValue entries
			// that LoadSearchUI filled in.
			this.textBoxSearchField1.Text = Preferences.FirstSearchFieldValue;
			this.textBoxSearchField2.Text = Preferences.SecondSearchFieldValue;
			this.textBoxSearchField3.Text = Preferences.ThirdSearchFieldValue;

            // Set Locale
            switch (Config.CurrentLocale)
            {
                // The locale check marks and movie item follow Config.CurrentLocale; an unknown
                // value leaves them as they were.
                case "us":
                    this.menuItemUS.Checked = true;
                    this.menuItemUK.Checked = false;
                    this.menuItemCA.Checked = false;
                    this.menuItemMovieTimes.Enabled = true;
                    break;
                case "uk":
                    this.menuItemUK.Checked = true;
                    this.menuItemUS.Checked = false;
                    this.menuItemCA.Checked = false;
                    this.menuItemMovieTimes.Enabled = false;
                    break;
                case "ca":
                    this.menuItemCA.Checked = true;
                    this.menuItemUS.Checked = false;
                    this.menuItemUK.Checked = false;
                    this.menuItemMovieTimes.Enabled = false;
                    break;
            }
		}

		private void SavePreferences()
		{
			// Throws if nothing is selected. Field text is stored as it stands, trimmed only if
			// ValidateUI ran first.
			Preferences.ProductTypeValue = this.comboBoxProductTypeList.SelectedValue.ToString();

			Preferences.FirstSearchFieldValue = this.textBoxSearchField1.Text;
			Preferences.SecondSearchFieldValue = this.textBoxSearchField2.Text;
			Preferences.ThirdSearchFieldValue = this.textBoxSearchField3.Text;

			// The first checked sort item's text is stored. If none is checked, the earlier
			// SortFieldValue is kept.
			if(!this.menuSort.Enabled)
				Preferences.SortFieldValue = string.Empty;
			else
			{
				IEnumerator sortEnum = this.menuSort.MenuItems.GetEnumerator();
				while(sortEnum.MoveNext())
				{
					MenuItem sortMenu = (MenuItem)sortEnum.Current;
					if (sortMenu.Checked)
					{
						Preferences.SortFieldValue = sortMenu.Text;
						break;
					}
				}
			}
		}

		private void HighlightText()
		{
			// Selecting all the text in each box makes typing replace the old value.
			this.textBoxSearchField1.SelectAll();
			this.textBoxSearchField2.SelectAll();
			this.textBoxSearchField3.SelectAll();
		}

		private void ChangeLocale()
		{
			// Configure leaves the first product type selected; the loop below restores
			// preferences only if the saved key exists in the new locale's list.
			this.Configure();
			
			//Allow user to be able to use all the menu items
			this.menuSearch.Enabled = true;
			this.menuLeft.Enabled = true;
						
			//Restore the saved preferences if the saved product type exists in this locale
			foreach (UIProduct uiProduct in UIProducts.ProductList)
			{
				if (uiProduct.ProductKey.Equals(Preferences.ProductTypeValue))
				{
					this.LoadPreferences();
					break;
				}
			}

			//Clear Shopping Cart

			if (WindowManager.Windows.DoesWindowExist("ShoppingCart"))
			{
               ((ShoppingCart) WindowManager.Windows.GetWindow("ShoppingCart")).Cart.ClearCart();
			   // The cart is emptied only when its window exists, and the menu entry is reset to
			   // match.
			   this.menuCart.Text = "Cart (0)";
			   this.menuCart.Enabled = false; 
			}

            // Lets WindowManager tell the other windows that the locale has changed.
            WindowManager.Windows.LocaleChanged();

			this.HighlightText();
			// Ends the wait cursor started in MenuItemLocaleChange_Click.
			Cursor.Current = Cursors.Default;

		}

        /// <summary>
        /// This method will help user to view help manual
        /// </summary>
        private void MenuItemHelp_Click(object sender, EventArgs e)
        {
            try
            {
                Help help= new Help();
                help.ShowDialog();
                // A closed dialog is not disposed by itself, and Dispose removes its message handler.
                help.Dispose();
            }
            catch (Exception)
            {
                MessageBox.Show(Config.OperationErrorMessage, Config.ApplicationName);
            }
        }


		#endregion

		#region Private variables

		private MainMenu menuAmazon;
		private MenuItem menuLeft;
		private MenuItem menuSort;
		private MenuItem menuCart;
		private MenuItem menuExit;

		private Panel panelSearch;

		private Label labelSearchField1;
		private TextBox textBoxSearchField1;

		private Label labelSearchField2;
		private TextBox textBoxSearchField2;

		private Label labelSearchField3;
		private TextBox textBoxSearchField3;

		private MenuItem menuSearch;
		private Panel panelTop;
		private Label labelTop;
		private Panel panelRuler;
		private ComboBox comboBoxProductTypeList;
		/// <summary>
		/// Backs SearchProductTypeName and is set only by BuildUI.
		/// </summary>
		private string searchProductTypeName;

		// Panels
		private Panel panelSearchFieldOne;
		private Panel panelSearchFieldTwo;
		private Panel panelSearchFieldThree;
		private Panel panelComboBox;
		private MenuItem menuItemSeparatorOne;
		private MenuItem menuItemSeparatorTwo;
		private MenuItem menuItem1;
        private MenuItem menuItemMovieTimes;
		private MenuItem menuSystemUpdate;
        private WhereFrom backPage;
		private MenuItem menuItemAbout;
		private MenuItem menuItem5;
        private MenuItem menuItemChangeLocale;
		/// <summary>
		/// Created in the constructor and shown only through ShowProgressBar.
		/// </summary>
		private ProgressBarPanel progressBarPanel;
		private MenuItem menuItemHelp;
        private MenuItem menuItemUS;
        private MenuItem menuItemUK;
        private MenuItem menuItemCA;

        
		/// <summary>
		/// Stays false until the first Load restores preferences; the LoadPreferences call in
		/// ChangeLocale does not set it.
		/// </summary>
		private bool isLoadPreferenceCalled;
        #endregion
	}
}
