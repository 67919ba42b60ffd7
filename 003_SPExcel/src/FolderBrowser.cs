/*
 * Builds a modal file or folder picker as a tree view of the device file system, under one root
 * node labelled "Smartphone" that stands for the filesystem root. Reset builds the root and its
 * first level, and each node's children are read from disk when it is first selected. In file
 * mode, files matching Filter are listed beside subfolders. SelectedPath is the chosen node's tree
 * path with "Smartphone" removed. Done or Enter closes the form with OK; Cancel closes it with
 * Cancel.
 */
#region Using directives

using System;
using System.IO;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using Microsoft.WindowsCE.Forms;

#endregion

namespace SPExcel
{	
	internal class FolderBrowser : System.Windows.Forms.Form
	{		
		#region Forms Designer 
		private System.Windows.Forms.MainMenu mainMenu1;
		private System.Windows.Forms.ImageList ilIcons;
		private System.Windows.Forms.TreeView tvFolders;
		private string m_selectedpath;
        private MenuItem mnuCancel;
        private MenuItem mnuDone;
        private bool m_foldersonly;
        /// <summary>
        /// Set to folder or csv whenever a node with that tag is created, so it holds the kind of
        /// the last tagged node built.
        /// </summary>
        private CustomFile.FileTypes m_filetype;
		private void InitializeObjects()
		{
			// 
			// tvFolders
			// 
			this.tvFolders = new TreeView();
			this.ilIcons = new ImageList();
			this.tvFolders.ImageList = this.ilIcons;
			this.tvFolders.Bounds = new System.Drawing.Rectangle(8, 32, 152, 112);
			this.tvFolders.ShowRootLines = false;
			// 
			// ilIcons
			// 
			this.ilIcons.ImageSize = new System.Drawing.Size(16, 16);
			// 
			// FolderBrowserDialog
			// 
			this.ClientSize = new System.Drawing.Size(170, 175);
			this.ControlBox = false;
			this.tvFolders.Parent = this;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
            // International
			this.Text = "Ouvrir";
             this.tvFolders.AfterSelect += new TreeViewEventHandler(tvFolders_AfterSelect);
             // Pressing Enter while Done is enabled accepts the dialog just as the Done menu item
             // does.
             this.tvFolders.KeyDown += new System.Windows.Forms.KeyEventHandler(this.tvFolders_KeyUp);
			this.Resize += new EventHandler(FolderBrowserDialog_Resize);
		}
		
		private void InitializeMenus()
		{
			this.mainMenu1 = new MainMenu();
             this.mnuCancel = new MenuItem();
             this.mnuDone = new MenuItem();
             mainMenu1.MenuItems.Add(this.mnuCancel);
             mainMenu1.MenuItems.Add(this.mnuDone);
            // Cancel button
             this.mnuCancel.Text = "Annuler";
             this.mnuCancel.Click += new System.EventHandler(this.mnuCancel_Click);
            // Done button
             this.mnuDone.Enabled = false;
             this.mnuDone.Text = "Terminé";
             this.mnuDone.Click += new System.EventHandler(this.mnuDone_Click);
             //
            // mainMenu object
            //
            this.Menu = this.mainMenu1;
		}
		
		private void InitializeComponent()
		{
			this.InitializeMenus();
			this.InitializeObjects();
		}
		#endregion
		
		/// <summary>
		/// Holds patterns separated by '|'; for example "*.csv|*.txt" runs two GetFiles searches in
		/// AddFiles.
		/// </summary>
		private string m_filterstring = "*.csv";
        /// <summary>
        /// Kept between AddFolders calls so that each InitDirs entry is matched only under a parent
        /// named after the entry before it.
        /// </summary>
        private string previousDir = "";
		public FolderBrowser()
		{
			this.InitializeComponent();
			// The order of these four images fixes the indices used later: 0 folder, 1 device
			// (root), 2 card, 3 csv file.
			this.ilIcons.Images.Add(new Bitmap(System.Reflection.Assembly.GetExecutingAssembly().GetManifestResourceStream("SPExcel.Images.Folder.gif")));
			this.ilIcons.Images.Add(new Bitmap(System.Reflection.Assembly.GetExecutingAssembly().GetManifestResourceStream("SPExcel.Images.Device.gif")));
			this.ilIcons.Images.Add(new Bitmap(System.Reflection.Assembly.GetExecutingAssembly().GetManifestResourceStream("SPExcel.Images.Card.gif")));
			this.ilIcons.Images.Add(new Bitmap(System.Reflection.Assembly.GetExecutingAssembly().GetManifestResourceStream("SPExcel.Images.csv.gif")));
			this.tvFolders.ImageIndex = 0;
			this.tvFolders.SelectedImageIndex = 0;
			this.m_filetype = CustomFile.FileTypes.folder;
			// With a backslash separator, FullPath such as "Smartphone\My Documents" becomes "\My
			// Documents" once "Smartphone" is removed.
			this.tvFolders.PathSeparator = @"\";	
             //-- International
            if (Config.CurrentLanguage == "en") {
                this.TranslateForm();
            }
		}
		
        public string Filter {
            get { return m_filterstring; }
            set { m_filterstring = value; }
        }
		public bool FoldersOnly {
			get { return m_foldersonly; }
			set { m_foldersonly = value; }
		}
		public string SelectedPath{
			get { return m_selectedpath; }
		}
		public CustomFile.FileTypes FileType{
			get { return m_filetype; }
		}
         private void TranslateForm() {
             // Translate menu items and the form
             this.mnuCancel.Text = Tools.GetText("FolderBrowserForm.mnuCancel");
             this.mnuDone.Text = Tools.GetText("FolderBrowserForm.mnuDone");
             this.Text = Tools.GetText("FolderBrowserForm.Text");
         }
		private void AddRoot()
		{			
			this.tvFolders.BeginUpdate();
			
			TreeNode new_node = this.tvFolders.Nodes.Add("Smartphone");
			
			new_node.ImageIndex = 1;
			new_node.SelectedImageIndex = 1;
				
			this.tvFolders.EndUpdate();
			
			return;
		}

		private void AddFolders(TreeNode tn)
		{
			// Folder nodes without the Temporary attribute have no Tag; unboxing the null throws,
			// and the catch treats such nodes as folders.
			CustomFile.FileTypes m_type;
			try
			{
				m_type = (CustomFile.FileTypes)tn.Tag;
			}
			catch
			{
				m_type = CustomFile.FileTypes.folder;
			}

			// csv file nodes are leaves, so selecting one loads nothing.
			if(m_type == CustomFile.FileTypes.csv)
			{
				return;
			}

			this.tvFolders.BeginUpdate();

			string path;
			if(tn.FullPath.Length == 0 || tn.FullPath == "Smartphone")
			{
				path = @"\";
			}
			else
			{
				path = tn.FullPath.Replace("Smartphone", "");
			}
				
			if (Directory.Exists(path))
			{
				foreach(string s in Directory.GetDirectories(path))
				{
					TreeNode new_node = new TreeNode();
					
					new_node.Text= Path.GetFileName(s.Replace(@"\", "/"));

					// Folders with the Temporary attribute get the card image (index 2) and an
					// explicit folder tag; other folders keep the default image 0.
					DirectoryInfo di = new DirectoryInfo((path.EndsWith(@"\") ? path : path + @"\") + new_node.Text);
					if((di.Attributes & FileAttributes.Temporary) == FileAttributes.Temporary)
					{
						new_node.ImageIndex = 2;
						new_node.SelectedImageIndex = 2;
						new_node.Tag = CustomFile.FileTypes.folder;
						this.m_filetype = CustomFile.FileTypes.folder;
					}
									
					tn.Nodes.Add(new_node);
                    // Opens a configured start path one level at a time. An entry matches when the
                    // folder name equals it (case ignored) and the parent text, with "Smartphone"
                    // removed, equals previousDir. With entries "My Documents" then "Data", the
                    // root's "My Documents" matches, because "" equals the initial previousDir.
                    // Selecting it raises AfterSelect, which loads its children. There, "Data"
                    // matches because previousDir became "My Documents" after the first entry
                    // failed.
                    foreach(string dir in Config.InitDirs){
                        if(dir.Length > 0){
                        string _parent = new_node.Parent.Text.Replace("Smartphone","");
                        if((string .Compare(new_node.Text,dir,true)==0)&(string .Compare(_parent,this.previousDir,false)==0)){
                            this.tvFolders.SelectedNode = new_node;
                            
                            new_node.Expand();
                            break;
                            
                        }
                       }
                        this.previousDir = dir;
                    }
				}
				// In folder-only mode files are never listed, so only directories can be chosen.
				if(!m_foldersonly)
				{
					AddFiles(tn);
				}
			}
			this.tvFolders.EndUpdate();
		}

		private void AddFiles(TreeNode tn)
		{
			this.tvFolders.BeginUpdate();

			string path;
			if (tn.FullPath == null || tn.FullPath.Length == 0 || tn.FullPath == "Smartphone")
			{
				path = @"\";
			}
			else
			{
				path = tn.FullPath.Replace("Smartphone", "");
			}

			if (Directory.Exists(path))
			{
				DirectoryInfo di = new DirectoryInfo(path);
				foreach(string s1 in this.m_filterstring.Split('|'))
				{
					foreach(FileInfo f in di.GetFiles(s1))
					{
						// Hidden files are skipped. Only an exact ".csv" extension gets the csv
						// icon and tag; files matching other patterns keep image 0 and no tag.
						if((f.Attributes & FileAttributes.Hidden) != FileAttributes.Hidden)
						{
							TreeNode new_node = new TreeNode();

							new_node.Text = f.Name;
							if(f.Extension == ".csv")
							{
								new_node.ImageIndex = 3;
								new_node.SelectedImageIndex = 3;
								new_node.Tag = CustomFile.FileTypes.csv;
								this.m_filetype = CustomFile.FileTypes.csv;
							}

							tn.Nodes.Add(new_node);
							
						}
					}
				}

			}
			this.tvFolders.EndUpdate();
		}
		
		/// <summary>
		/// Must run before the form is shown, because the tree is empty until this builds the root
		/// and its first level of folders.
		/// </summary>
		public void Reset()
		{
			this.m_selectedpath = "";
			this.tvFolders.Nodes.Clear();
			this.AddRoot();
			this.AddFolders(tvFolders.Nodes[0]);
			this.tvFolders.Nodes[0].Expand();
		}
		
		private void FolderBrowserDialog_Resize(object sender, EventArgs e)
		{
			// Fills the working area, with the tree's one-pixel border pushed just off screen on
			// each side.
			this.tvFolders.Bounds = new System.Drawing.Rectangle(-1, -1, Screen.PrimaryScreen.WorkingArea.Width +2, Screen.PrimaryScreen.WorkingArea.Height + 2);			
		}

		private void tvFolders_AfterSelect(object sender, TreeViewEventArgs e)
		{
			if(this.tvFolders.SelectedNode.FullPath.Length == 0 || this.tvFolders.SelectedNode.FullPath == "Smartphone")
			{
				this.m_selectedpath = @"\";
			}
			else
			{
				this.m_selectedpath = this.tvFolders.SelectedNode.FullPath.Replace("Smartphone", "");
			}
			
				// In file mode an existing directory cannot be accepted; Done is enabled only for
				// a path that is not a directory, which is a file node.
				if(this.m_foldersonly)
				{
					mnuDone.Enabled = true;
				}
				else
				{
					if(Directory.Exists(this.m_selectedpath))
					{
						mnuDone.Enabled = false;
					}
					else
					{
						mnuDone.Enabled = true;
					}
				}			
		
			// Children load once, on first selection; a folder that turns out to be empty is
			// re-read each time it is selected.
			if(this.tvFolders.SelectedNode.Nodes.Count == 0)
			{
				this.AddFolders(this.tvFolders.SelectedNode);
			}
		}
		
        private void mnuDone_Click(object sender, EventArgs e) {
            this.DialogResult = DialogResult.OK;
        }

        private void mnuCancel_Click(object sender, EventArgs e) {
            this.DialogResult = DialogResult.Cancel;
        }

        private void tvFolders_KeyUp(object sender, KeyEventArgs e) {
            if (this.mnuDone.Enabled &&
            e.KeyCode == System.Windows.Forms.Keys.Enter) {
                e.Handled = true;
                this.DialogResult = DialogResult.OK;
            }
        }
	}
}
