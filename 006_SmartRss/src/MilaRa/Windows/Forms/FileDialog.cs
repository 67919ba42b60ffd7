/*
 * Shows a folder browser in a form. load lists the current folder's parent, its subfolders and, in
 * open-file mode, the files that match the chosen filter pattern into a FileList. Enter on a
 * folder entry moves CurrentDir there and reloads. The Select menu stores the chosen entry in
 * SelectedFileName and SelectedPath and closes with OK, while Cancel closes with Cancel. Filter
 * and FilterIndex both reload the list, so each listing reflects CurrentDir and FileDialogMode as
 * they stand at that reload.
 */
using System;
using System.Drawing;
using System.Collections;
using System.Windows.Forms;
using OpenNETCF.Windows.Forms;
using System.IO;
using System.Reflection;
using SmartRss;
using System.Resources;

namespace MilaRa.Windows.Forms
{
	public class FileDialog : System.Windows.Forms.Form
	{
		private System.Windows.Forms.MainMenu mainMenu1;
		private MilaRa.Windows.Forms.FileList _fileList = null;
		private string _initialDir = null;
		private string _currentDir = null;
		private string _selectedFileName = null;
		private string _selectedPath = null;
		private System.Windows.Forms.MenuItem mnuSelect;
		private System.Windows.Forms.MenuItem mnuCancel;
        private ResourceManager resManager;
		private string _filter = "All Files|*.*";
		/// <summary>
		/// Name and pattern pairs split from _filter: even slots hold names, odd slots hold
		/// patterns.
		/// </summary>
		private string[] _filters = new String[] { "All Files", "*.*" };
		/// <summary>
		/// One-based pair number; load reads the pattern at _filters[_filterIndex * 2 - 1], so 1
		/// gives slot 1.
		/// </summary>
		private int _filterIndex = 1;
		private FileDialogModes _fileDialogMode = FileDialogModes.OpenFile;
		/// <summary>
		/// Starts in the folder that holds the running assembly's first module. The mode is stored
		/// before load runs because load leaves files out unless the mode is OpenFile.
		/// </summary>
		public FileDialog(FileDialogModes fileDialogMode, string lang)
		{
			InitializeComponent();

			_fileList =  new FileList();
			_fileList.Font = this.Font;
			Controls.Add(_fileList);
			InitialDir = Path.GetDirectoryName(Assembly.GetExecutingAssembly().GetModules()[0].FullyQualifiedName);
			FileDialogMode = fileDialogMode;

			_fileList.KeyDown += new KeyEventHandler(_fileList_KeyDown);
			_fileList.SelectedIndexChanged += new EventHandler(_fileList_SelectedIndexChanged);
			_fileList.Bounds = this.ClientRectangle;
			_fileList.Focus();
            resManager = Helper.GetResManager();
            SmartRss.Helper.TranslateForm(this, resManager, lang);
			load();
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
			this.mnuSelect = new System.Windows.Forms.MenuItem();
			this.mnuCancel = new System.Windows.Forms.MenuItem();
			// 
			// mainMenu1
			// 
			this.mainMenu1.MenuItems.Add(this.mnuSelect);
			this.mainMenu1.MenuItems.Add(this.mnuCancel);
			// 
			// mnuSelect
			// 
			this.mnuSelect.Text = "Select";
			this.mnuSelect.Click += new System.EventHandler(this.menuItem1_Click);
			// 
			// mnuCancel
			// 
			this.mnuCancel.Text = "Cancel";
			this.mnuCancel.Click += new System.EventHandler(this.menuItem2_Click);
			// 
			// FileDialog
			// 
			this.Font = new System.Drawing.Font("Nina", 11F, System.Drawing.FontStyle.Regular);
			this.Menu = this.mainMenu1;
			this.Text = "File";
		}
		#endregion


		/// <summary>
		/// Enter on a folder or parent entry opens it. Enter on a file does nothing, so a file is
		/// returned only through the Select menu.
		/// </summary>
		private void _fileList_KeyDown(object sender, KeyEventArgs e)
		{
			switch( e.KeyCode )
			{
				case Keys.Enter :
				{
					int index = _fileList.SelectedIndex;
					if( index < 0 )
					{
						break;
					}
					FileListItem fli = (FileListItem)_fileList.Items[ index ].Tag;
					if( fli.FileType == FileTypes.File )
					{
						break;
					}
					CurrentDir = fli.FullPathName;
					load();
				}
				break;
			}
		}

		/// <summary>
		/// Enables Select only for entries the mode can return. In OpenFile mode, folders and the
		/// parent entry are refused, and in any mode an entry whose path is exactly ".." is
		/// refused. With no selection the menu keeps its previous state.
		/// </summary>
		private void _fileList_SelectedIndexChanged(object sender, EventArgs e)
		{
			bool enableItem = true;
			int index = _fileList.SelectedIndex;
			if( index < 0 )
			{
				return;
			}
			FileListItem fli = (FileListItem)_fileList.Items[ index ].Tag;
			if( FileDialogMode == FileDialogModes.OpenFile )
			{
				if( fli.FileType == FileTypes.Directory || fli.FileType == FileTypes.ParentDirectory )
				{
					enableItem = false;	
				}
			}
			if (fli.FullPathName == "..")
			{
                enableItem = false;	
			}

            mnuSelect.Enabled = enableItem;
		}

		private void menuItem2_Click(object sender, EventArgs e)
		{
			this.DialogResult = DialogResult.Cancel;
			this.Close();
		}

		/// <summary>
		/// In OpenFile mode the chosen entry's full path goes to SelectedFileName and the shown
		/// folder to SelectedPath. In the other mode the entry's path goes to SelectedPath and the
		/// shown folder to SelectedFileName.
		/// </summary>
		private void menuItem1_Click(object sender, EventArgs e)
		{
			int index = _fileList.SelectedIndex;
			if( index < 0 )
			{
				return;
			}
			FileListItem fli = (FileListItem)_fileList.Items[ index ].Tag;
			this.DialogResult = DialogResult.OK;
			if (FileDialogMode == FileDialogModes.OpenFile)
			{
				SelectedFileName = fli.FullPathName;
                SelectedPath = CurrentDir;
			}
			else
			{
				SelectedPath = fli.FullPathName;
                SelectedFileName = CurrentDir;
			}
			this.Close();
		}

		/// <summary>
		/// Also moves CurrentDir but does not rebuild the list. The new folder appears on the next
		/// load, which the constructor, the Filter and FilterIndex setters and Enter on a folder
		/// trigger.
		/// </summary>
		public string InitialDir
		{
			set
			{
				_initialDir = value;
				CurrentDir = value;
			}
			get
			{
				return _initialDir;
			}
		}
		private string CurrentDir
		{
			set
			{
				_currentDir = value;
			}
			get
			{
				return _currentDir;
			}
		}
		public string SelectedFileName
		{
			set
			{
				_selectedFileName = value;
			}
			get
			{
				return _selectedFileName;
			}
		}
		public string SelectedPath
		{
			set
			{
				_selectedPath = value;
			}
			get
			{
				return _selectedPath;
			}
		}
		public FileDialogModes FileDialogMode
		{
			set
			{
				_fileDialogMode = value;
			}
			get
			{
				return _fileDialogMode;
			}
		}
		/// <summary>
		/// Splits on '|' into name and pattern pairs and reloads; "Opml Files|*.opml" gives two
		/// slots, with pattern "*.opml" at slot 1. FilterIndex is not reset, so it must still fit
		/// the new pair count.
		/// </summary>
		public string Filter
		{
			set
			{
				_filter = value;
				ArrayList al = new ArrayList();
				foreach( string s in _filter.Split( new char[] { '|' } ) )
				{
					al.Add( s );
				}
				_filters = (string[])al.ToArray( typeof( string ) );
				load();
			}
			get
			{
				return _filter;
			}
		}
		public int FilterIndex
		{
			set
			{
				// Accepts 1 through half the slot count; with two slots only 1 passes, and
				// anything else throws.
				if( value <= _filters.Length/2 & value > 0 )
				{
					_filterIndex = value;
					load();
				}
				else
				{
					throw new ArgumentOutOfRangeException( "FilterIndex greater than length of Filter collection" );
				}
			}
			get
			{
				return _filterIndex;
			}
		}
		/// <summary>
		/// Entries are added as the parent (when the folder has one), then subfolders, then files.
		/// The first entry is then selected and scrolled into view.
		/// </summary>
		private void load()
		{
			string[] dirs = Directory.GetDirectories( CurrentDir );
			OwnerDrawnListItemCollection odlic = new OwnerDrawnListItemCollection();
			if( new DirectoryInfo( CurrentDir ).Parent != null )
			{
				DirectoryInfo di = new DirectoryInfo( CurrentDir );
				odlic.Add( new OwnerDrawnListItem( new FileListItem( di.Parent.FullName, FileTypes.ParentDirectory ) ) );
			}
			for( int i=0;i < dirs.Length; i++ )
			{
				odlic.Add( new OwnerDrawnListItem( new FileListItem( dirs[ i ], FileTypes.Directory ) ) );
			}
            if (FileDialogMode == FileDialogModes.OpenFile)
            {
                string temp = _filters[_filterIndex * 2 - 1];
                // A pattern such as "*.xml;*.opml" is queried once per part, so a file matching
                // two parts appears once for each matching part.
                foreach (string pattern in temp.Split(new char[] { ';' }))
                {
                    string[] files = Directory.GetFiles(CurrentDir, pattern);
                    for (int i = 0; i < files.Length; i++)
                    {
                        odlic.Add(new OwnerDrawnListItem(new FileListItem(files[i], FileTypes.File)));
                    }
                }
            }
			_fileList.AddItems( odlic );
			_fileList.SelectedIndex = 0;
			_fileList.EnsureVisible( _fileList.SelectedIndex );
			_fileList.Refresh();
		}
	}
}
