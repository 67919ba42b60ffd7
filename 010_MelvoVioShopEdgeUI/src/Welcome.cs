/*
 * Acts as the startup form. Main adds it to the shared WindowManager and runs it. On load it reads
 * the stored preferences: with no stored locale it shows a locale picker and turns the Search menu
 * item into "Done", otherwise it starts setup at once. Setup runs on a worker thread in
 * LoadSetupDetails, which then uses Invoke to return to the UI thread. There it either opens the
 * Search window or closes this form if Exit was chosen during loading. exitRequest and
 * configThreadStatus are shared between the two threads and guarded by statusLock.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using System.Reflection;
using MelvoVio.ShopEdge.OM;
using Microsoft.WindowsCE.Forms;

namespace MelvoVio.ShopEdge.UI
{
	/// <summary>
	/// Summary description for Welcome.
	/// </summary>
	public class Welcome : System.Windows.Forms.Form, IMessageFilter
	{
		private System.Windows.Forms.MainMenu menuShop;
		private System.Windows.Forms.MenuItem menuItemShop;
		private System.Windows.Forms.MenuItem menuItemExit;
		private System.Windows.Forms.PictureBox splashImage;
		private System.Windows.Forms.PictureBox pictureBoxLogo;
		private System.Windows.Forms.Panel panelLoading;
		private System.Windows.Forms.Label labelLoading;
		private System.Windows.Forms.Panel panelLocale;
		private System.Windows.Forms.Label labelLocale;
		private System.Windows.Forms.ComboBox comboBoxLocale;
		/// <summary>
		/// LoadSetupDetails sets this to "running" and "stopped". Like exitRequest, which
		/// MenuItemExit_Click sets to "true", it is only touched under statusLock.
		/// </summary>
		private string configThreadStatus = string.Empty;
		private string exitRequest = string.Empty;
		private readonly object statusLock = new object();
		private IntPtr windowHandle = IntPtr.Zero;
		
		private WhereFrom backPage;

		public WhereFrom BackPage
		{
			get { return backPage;}
			set { backPage = value;}
		}

		public Welcome()
		{
			InitializeComponent();
			this.Text = "ShopEdge";
			ApplicationEx.AddMessageHandler(this);
			// Stored so PreFilterMessage can tell hotkeys aimed at this form apart from those
			// aimed at other windows.
			windowHandle = APIProvider.GetControlHandle(this);
		}
		
		public static void Main()
		{
			try
			{
				ApplicationEx.AddMessageFilter(WindowMessage.WM_CLOSE);
				ApplicationEx.AddMessageFilter(WindowMessage.WM_HIBERNATE);
				ApplicationEx.AddMessageFilter(WindowMessage.WM_HOTKEY);
				WindowManager appManager = new WindowManager();
				ApplicationEx.AddMessageHandler(appManager);
				// NewWindow files the form under its type name, "Welcome", and shows it; GetWindow
				// looks up that key on the next line.
				WindowManager.Windows.NewWindow(new Welcome());
				ApplicationEx.Run(WindowManager.Windows.GetWindow("Welcome"));
			}
			catch (Exception e)
			{
				string message = e.Message;				
				try	
				{
					// After a startup failure, ApplicationEx.Exit is attempted and any failure
					// from it is ignored.
					ApplicationEx.Exit();
				}
				catch (Exception)
				{
				}
			}
		}

		#region IMessageFilter interface method
		
		public bool PreFilterMessage(ref Microsoft.WindowsCE.Forms.Message m)
		{
			switch ((WindowMessage)m.Msg)
			{
				case WindowMessage.WM_HOTKEY:
					// VK_TBACK is hotkey id 2. Only that key aimed at this form's handle returns
					// true; every other message falls through to false.
					if (m.WParam.ToInt32() == (int)HotKey.VK_TBACK)
					{
						if (windowHandle.Equals(m.HWnd))
						{
							return true;
						}
					}
					break;

				case WindowMessage.WM_CLOSE:
					break;

				case WindowMessage.WM_HIBERNATE:
					break;

				default:
					break;
			}
			// allow further message processing
			return false;
		}
		
		#endregion
				
		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			base.Dispose( disposing );
		}

		#region - Designer generated code -
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(Welcome));
			this.menuShop = new System.Windows.Forms.MainMenu();
			this.menuItemShop = new System.Windows.Forms.MenuItem();
			this.menuItemExit = new System.Windows.Forms.MenuItem();
			this.splashImage = new System.Windows.Forms.PictureBox();
			this.pictureBoxLogo = new System.Windows.Forms.PictureBox();
			this.panelLoading = new System.Windows.Forms.Panel();
			this.labelLoading = new System.Windows.Forms.Label();
			this.panelLocale = new System.Windows.Forms.Panel();
			this.labelLocale = new System.Windows.Forms.Label();
			this.comboBoxLocale = new System.Windows.Forms.ComboBox();
			// 
			// menu
			// 
			this.menuShop.MenuItems.Add(this.menuItemShop);
			this.menuShop.MenuItems.Add(this.menuItemExit);
			// 
			// menuItemShop
			// 
			this.menuItemShop.Text = "Search";
			this.menuItemShop.Click += new EventHandler(this.MenuItemShop_Click);
			// 
			// menuItemExit
			// 
			this.menuItemExit.Text = "Exit";
			this.menuItemExit.Click += new EventHandler(this.MenuItemExit_Click);
			// 
			// splashImage
			// 
			this.splashImage.Image = ((System.Drawing.Image)(resources.GetObject("splashImage.Image")));
			this.splashImage.Location = new System.Drawing.Point(0, 85);
			this.splashImage.Size = new System.Drawing.Size(176, 92);
			this.splashImage.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage;
			// 
			// pictureBoxLogo
			// 
			this.pictureBoxLogo.Image = ((System.Drawing.Image)(resources.GetObject("pictureBoxLogo.Image")));
			this.pictureBoxLogo.Size = new System.Drawing.Size(176, 34);
			// 
			// panelLoading
			// 
			this.panelLoading.BackColor = Color.FromArgb(255, 204, 0);
			this.panelLoading.Controls.Add(this.labelLoading);
			this.panelLoading.Location = new System.Drawing.Point(0, 35);
			this.panelLoading.Size = new System.Drawing.Size(176, 50);
			// 
			// labelLoading
			// 
			this.labelLoading.Font = new System.Drawing.Font("Nina", 9, System.Drawing.FontStyle.Bold);
			this.labelLoading.ForeColor = Color.FromArgb(153, 0, 0);
			this.labelLoading.Location = new System.Drawing.Point(0, 8);
			this.labelLoading.Size = new System.Drawing.Size(176, 50);
			this.labelLoading.Text = "Please wait while                      application is  loading...";
			this.labelLoading.TextAlign = System.Drawing.ContentAlignment.TopCenter;
			// 
			// panelLocale
			// 
			this.panelLocale.BackColor = Color.FromArgb(255, 204, 0);
			this.panelLocale.Controls.Add(this.labelLocale);
			this.panelLocale.Controls.Add(this.comboBoxLocale);
			this.panelLocale.Location = new System.Drawing.Point(0, 35);
			this.panelLocale.Size = new System.Drawing.Size(176, 50);
			this.panelLocale.Visible = false;
			// 
			// labelLocale
			// 
			this.labelLocale.Font = new System.Drawing.Font("Nina", 9, System.Drawing.FontStyle.Bold);
			this.labelLocale.ForeColor = Color.FromArgb(153, 0, 0);
			this.labelLocale.Location = new System.Drawing.Point(10, 6);
			this.labelLocale.Size = new System.Drawing.Size(150, 18);
			this.labelLocale.Text = "Select Locale:";
			// 
			// comboBoxLocale
			// 
			this.comboBoxLocale.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.comboBoxLocale.Font = new System.Drawing.Font("Nina", 9, System.Drawing.FontStyle.Bold);
			this.comboBoxLocale.Items.Add("United States");
			this.comboBoxLocale.Items.Add("United Kingdom");
			this.comboBoxLocale.Items.Add("Canada");
			this.comboBoxLocale.Location = new System.Drawing.Point(10, 24);
			this.comboBoxLocale.Size = new System.Drawing.Size(150, 22);
			// 
			// Welcome
			// 
			this.BackColor = Color.FromArgb(254, 246, 216);
			this.ClientSize = new System.Drawing.Size(170, 172);
			this.Controls.Add(this.panelLoading);
			this.Controls.Add(this.pictureBoxLogo);
			this.Controls.Add(this.splashImage);
			this.Controls.Add(this.panelLocale);
			this.Menu = this.menuShop;
			this.Text = "ShopEdge";
			this.KeyDown += new System.Windows.Forms.KeyEventHandler(this.Welcome_KeyDown);
			this.GotFocus += new EventHandler(this.Welcome_GotFocus);
			// On the desktop GotFocus seldom reaches the form: bring Search up once Welcome is on screen.
			this.Shown += delegate { BeginInvoke(new EventHandler(this.Welcome_GotFocus)); };
			this.Load += new EventHandler(this.Welcome_Load);
		}
		#endregion

		private void Welcome_Load(object sender, System.EventArgs e)
		{
			try
			{
				// Search stays off until GotoSearchPage runs, while Exit remains usable so loading
				// can be cancelled.
				menuItemShop.Enabled = false;
				menuItemExit.Enabled = true;

				// load the preferences and initialize the base URL
				string folderPath = System.IO.Path.GetDirectoryName(Assembly.
					GetExecutingAssembly().Location);
				Initializer initializer = new Initializer(folderPath, "Config.xml", 
					"Version.txt");
				initializer.LoadPreferencesFromFile();

				// display the locale selection if necessary
				if(Preferences.LocaleValue.Length == 0)
				{
					// While a locale is being chosen, Exit is off and the Search item reads
					// "Done", so the next click confirms the choice in MenuItemShop_Click.
					menuItemExit.Enabled = false;
					panelLocale.Visible = true;
					// Preselecting the first entry keeps SelectedItem non-null for
					// MenuItemShop_Click.
					comboBoxLocale.SelectedIndex = 0;
					panelLoading.Visible = false;
					this.menuItemShop.Text = "Done";
					this.menuItemShop.Enabled = true;
				}
				else
				{
					// set the locale and load the configuration
					Config.CurrentLocale = Preferences.LocaleValue;
					// Runs setup off the UI thread so the form keeps painting.
					new System.Threading.Thread(new System.Threading.ThreadStart(LoadSetupDetails)).Start();
				}
				ApplicationEx.DoEvents();
			}
			catch(Exception)
			{
				System.Windows.Forms.MessageBox.Show(Config.OperationErrorMessage, Config.ApplicationName);
			}
		}

		/// <summary>
		/// Before setup there is no Search window in WindowManager, so this does nothing.
		/// Afterwards, coming back to Welcome passes straight on to Search with WhereFrom.None.
		/// </summary>
		private void Welcome_GotFocus(object sender, System.EventArgs e)
		{
			try
			{
				if(WindowManager.Windows.DoesWindowExist("Search"))
				{
					WindowManager.Windows.ShowWindow("Search", WhereFrom.None);
				}	
			}
			catch(Exception)
			{
				System.Windows.Forms.MessageBox.Show(Config.OperationErrorMessage, Config.ApplicationName);
			}
		}
		
		/// <summary>
		/// Does not close the form. LoadSetupDetails reads the flag once setup completes and then
		/// closes Welcome instead of opening Search.
		/// </summary>
		private void MenuItemExit_Click(object sender, System.EventArgs e)
		{
			try
			{
				lock (statusLock)
				{
					exitRequest = "true";
				}
				labelLoading.Text = "Application shutting down...";
			}
			catch(Exception)
			{
				System.Windows.Forms.MessageBox.Show(Config.OperationErrorMessage, Config.ApplicationName);
			}
		}

		private void Welcome_KeyDown(object sender, System.Windows.Forms.KeyEventArgs e)
		{
			try
			{
				// Matches the key by its enum name. Unlike the GotFocus path, ShowWindow here
				// leaves WindowManager's WhereFrom unchanged.
				if(e.KeyCode.ToString().Equals("Escape"))
				{
					e.Handled = true;
					if(WindowManager.Windows.DoesWindowExist("Search"))
					{
						WindowManager.Windows.ShowWindow("Search");
					}
				}
			}
			catch(Exception)
			{
				System.Windows.Forms.MessageBox.Show(Config.OperationErrorMessage, Config.ApplicationName);
			}
		}

		private void MenuItemShop_Click(object sender, System.EventArgs e)
		{
			try
			{
				// Maps the three combo entries to the locale codes stored in Config.CurrentLocale.
				switch(this.comboBoxLocale.SelectedItem.ToString())
				{
					case "United States":
						Config.CurrentLocale = "us";
						break;
					case "United Kingdom":
						Config.CurrentLocale = "uk";
						break;
					case "Canada":
						Config.CurrentLocale = "ca";
						break;
				}
				panelLoading.Visible = true;
				// The loading and locale panels share the same bounds, so the loading panel is
				// raised above.
				panelLoading.BringToFront();
				panelLocale.Visible = false;
				this.menuItemShop.Text = "Search";
				this.menuItemShop.Enabled = false;
				this.menuItemExit.Enabled = true;
				ApplicationEx.DoEvents();
				new System.Threading.Thread(new System.Threading.ThreadStart(LoadSetupDetails)).Start();
			}
			catch(Exception)
			{
				System.Windows.Forms.MessageBox.Show(Config.OperationErrorMessage, Config.ApplicationName);
			}
		}

		private void LoadSetupDetails()
		{
			lock(statusLock)
			{
				configThreadStatus = "running";
			}
			string folderPath = System.IO.Path.GetDirectoryName(Assembly.
				GetExecutingAssembly().Location);
			Initializer initializer = new Initializer(folderPath, "Config.xml", 
				"Version.txt");
			Query.SetServiceUrl();
			initializer.Setup();
			bool exitRequested;
			// Setting the stopped status and reading the exit flag under one lock splits Exit
			// clicks cleanly. A click before this point closes the form; a click after it has no
			// further effect here.
			lock(statusLock)
			{
				configThreadStatus = "stopped";
				exitRequested = exitRequest.Equals("true");
			}
			if(!exitRequested)
			{
				// Invoke runs the handler on the UI thread, which owns the controls it changes.
				this.Invoke(new EventHandler(GotoSearchPage));
			}
			else
			{
				try
				{
					this.Invoke(new EventHandler(CloseWelcome));
				}
				catch(Exception)
				{
				}
			}
		}

		private void CloseWelcome(object sender, System.EventArgs e)
		{
			this.Close();
		}

		private void GotoSearchPage(object sender, System.EventArgs e)
		{
			this.menuItemExit.Text = "";
			this.menuItemExit.Enabled = false;
			ApplicationEx.DoEvents();
			if(WindowManager.Windows.DoesWindowExist("Search"))
			{
				((Search) WindowManager.Windows.GetWindow("Search")).BackPage = WhereFrom.Search;
				WindowManager.Windows.ShowWindow("Search", WhereFrom.None);
			}	
			else
			{
				WindowManager.Windows.NewWindow(new Search(WhereFrom.None), WhereFrom.None);
			}
			labelLoading.Visible = false;
		}
	}
}
