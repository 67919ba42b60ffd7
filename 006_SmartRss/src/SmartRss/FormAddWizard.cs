/*
 * Offers five ways to add feed channels and lets the user pick one from a full-window menu list;
 * pressing Enter opens the matching child dialog modally. Every child receives the same Feeds2,
 * config and resource manager this form was given. After each child closes, its Dirty flag is ORed
 * into this form's own, so Dirty reports whether any child changed the feed list. The first choice
 * picks a local OPML file, the next three open an OpmlBrowser on a fixed remote source, and the
 * last opens a single-feed entry form.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using System.Resources;

namespace SmartRss
{
	/// ---------------------------------------------------------------------
	/// <summary>
	/// FormAddWizard.cs
	/// </summary>
	/// ---------------------------------------------------------------------
	public class FormAddWizard : System.Windows.Forms.Form
	{
		/// <summary>
		/// Starts false and only becomes true once a child dialog reports a change; callers read it
		/// through Dirty after this form closes.
		/// </summary>
		private bool _dirty = false;
	
		private MenuView _menuView;
		/// <summary>
		/// HandleKeyDown picks the action by index, so index 0 is the file import and index 4 the
		/// typed address; reordering this array without changing that if-chain pairs labels with
		/// the wrong actions.
		/// </summary>
		private string[] _menuItems={"Import .opml file", "Import from Bloglines", "MilaRa's picks", "www.ipodder.org", "Type an Url"};
		private Feeds2 _feeds2;
		private SmartRssConfig _config;
		private ResourceManager _resManager;
		private System.Windows.Forms.MainMenu mainMenu1;
		private System.Windows.Forms.MenuItem mnuDone;
		
		/// ---------------------------------------------------------------------
		/// <summary>
		/// Dirty
		/// </summary>
		/// ---------------------------------------------------------------------
		public bool Dirty
		{
			get
			{ 
				return _dirty; 
			}
			set 
			{
				_dirty = value;
			}
		}				
		
		
		/// ---------------------------------------------------------------------
		/// <summary>
		/// FormAddWizard
		/// </summary>
		/// <param name="feeds2"></param>
		/// <param name="config"></param>
		/// <param name="resManager"></param>
		/// ---------------------------------------------------------------------
		public FormAddWizard(Feeds2 feeds2, SmartRssConfig config, ResourceManager resManager)
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();

			_feeds2 = feeds2;
			_config = config;
			_resManager = resManager;
			
			_menuView = new MenuView();
			_menuView.Parent = this;
			_menuView.Font = this.Font;
			// The bounds are taken once from the client area at construction; nothing in this file
			// updates them later.
			_menuView.Bounds = this.ClientRectangle;
			_menuView.BackColor = Color.FromArgb(44, 113, 183);
			_menuView.AddMenuItems(_menuItems);
			if (_menuView.Items.Count >= 0)
			{
				_menuView.SelectedIndex = 0;				
			}								
			// Keys are handled only through the menu view's KeyDown; the form itself has no key
			// handler.
			_menuView.KeyDown += new KeyEventHandler(_menuView_KeyDown);
		}

		/// ---------------------------------------------------------------------
		/// <summary>
		/// Dispose
		/// </summary>
		/// ---------------------------------------------------------------------
		protected override void Dispose( bool disposing )
		{
			base.Dispose( disposing );
		}
		
		#region InitializeComponent()
		/// ---------------------------------------------------------------------
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		/// ---------------------------------------------------------------------
		private void InitializeComponent()
		{
			this.mainMenu1 = new System.Windows.Forms.MainMenu();
			this.mnuDone = new System.Windows.Forms.MenuItem();
			// 
			// mainMenu1
			// 
			this.mainMenu1.MenuItems.Add(this.mnuDone);
			// 
			// mnuDone
			// 
			this.mnuDone.Text = "Done";
			this.mnuDone.Click += new System.EventHandler(this.menuDone_Click);
			// 
			// FormAddWizard
			// 
			this.Font = new System.Drawing.Font("Nina", 9F, System.Drawing.FontStyle.Regular);
			this.Menu = this.mainMenu1;
			this.Text = "Add Channel";

		}
		#endregion

		/// ---------------------------------------------------------------------
		/// <summary>
		/// menuDone_Click
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		/// ---------------------------------------------------------------------
		private void menuDone_Click(object sender, System.EventArgs e)
		{
			this.Close();
		}

		/// ---------------------------------------------------------------------
		/// <summary>
		/// _menuView_KeyDown
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		/// ---------------------------------------------------------------------
		private void _menuView_KeyDown(object sender, KeyEventArgs e)
		{
			HandleKeyDown(e.KeyCode);
		}

		/// ---------------------------------------------------------------------
		/// <summary>
		/// HandleKeyDown
		/// </summary>
		/// <param name="pKeyCode"></param>
		/// ---------------------------------------------------------------------
		private void HandleKeyDown(Keys pKeyCode)
		{
			switch (pKeyCode)
			{
				case Keys.Enter:
						// SelectedIndex is -1 when nothing is selected; then no dialog opens, but
						// focus is still handed back below.
						int i = _menuView.SelectedIndex;
						if (i != -1)
						{
							if (i == 0)
							{
								MilaRa.Windows.Forms.FileDialog fileDialog = new MilaRa.Windows.Forms.FileDialog(MilaRa.Windows.Forms.FileDialogModes.OpenFile, _config.Lang );
								fileDialog.Filter = "Opml Files|*.opml";
								// InitialDir is set only when a folder from an earlier import has
								// been stored.
								if(_config.LastImportPath != "")
								{
									fileDialog.InitialDir = _config.LastImportPath;
								}
								System.Windows.Forms.DialogResult dialog = fileDialog.ShowDialog();
								if( dialog == DialogResult.OK )
								{
									// The folder is stored and written to the config file before
									// the browser opens, so the next import starts in the same
									// place.
									_config.LastImportPath = fileDialog.SelectedPath;
									_config.SaveConfigToFile();
									string opmlFilePath = fileDialog.SelectedFileName;
									// The same OpmlBrowser constructor receives a local file path
									// here and remote addresses in the Proc methods below; false
									// is passed as in every case except BloglinesProc, which
									// passes true.
									OpmlBrowser f = new OpmlBrowser(_feeds2, _config, _resManager, opmlFilePath, false);
									f.ShowDialog();
									// Dirty stays set once the browser that just closed reports
									// a change; the other choices below do the same.
									this._dirty = this._dirty || f.Dirty;
								}
							}
							else if (i == 1)
							{
								// Bloglines proc.
								BloglinesProc();
							}
							else if (i == 2)
							{
								// MilaRa proc.
								MilaRaProc();
							}
							else if (i == 3)
							{
								// IPodder proc.
								IPodderProc();
							}
							else if (i == 4)
							{
								// The result of this dialog is read only through its Dirty flag.
								FrmAddFeed frmAddFeed = new FrmAddFeed("add", _feeds2, 0 , _config, _resManager);
								frmAddFeed.ShowDialog();
								this._dirty = this._dirty || frmAddFeed.Dirty;
								frmAddFeed = null;
							}

							
						}
						
						// On the desktop no key reaches the list after a child dialog until it has the focus back.
						_menuView.Focus();
					break;
			}
		}
		
		/// ---------------------------------------------------------------------
		/// <summary>
		/// IPodderProc
		/// </summary>
		/// ---------------------------------------------------------------------
		private void IPodderProc()
		{
			// This fixed address goes through the same OpmlBrowser path as a local file would.
			string opmlFilePath = @"http://www.ipodder.org/discuss/reader$4.opml";
			OpmlBrowser f = new OpmlBrowser( _feeds2, _config, _resManager, opmlFilePath, false);
			f.ShowDialog();
			this._dirty = this._dirty || f.Dirty;
		}

		/// ---------------------------------------------------------------------
		/// <summary>
		/// MilaRaProc
		/// </summary>
		/// ---------------------------------------------------------------------
		private void MilaRaProc()
		{
			string opmlFilePath = @"http://www.milara.example/Feeds/picks.xml";
			OpmlBrowser f = new OpmlBrowser(_feeds2, _config, _resManager, opmlFilePath, false);
			f.ShowDialog();
			this._dirty = this._dirty || f.Dirty;
		}

		/// ---------------------------------------------------------------------
		/// <summary>
		/// BloglinesProc
		/// </summary>
		/// ---------------------------------------------------------------------
		private void BloglinesProc()
		{
			string opmlFilePath = @"http://rpc.bloglines.com/listsubs";
			// Unlike the other sources, this passes true; IntroText is set before ShowDialog so it
			// is in place when the dialog appears.
			OpmlBrowser f = new OpmlBrowser(_feeds2, _config, _resManager, opmlFilePath , true );
			f.IntroText = "Sign up an account at www.bloglines.com";
			f.ShowDialog();
			this._dirty = this._dirty || f.Dirty;
		}

		
	}
}
