/*
 * A modal dialog that asks for a row count, a column count, a file name and a folder, then writes
 * an empty semicolon-separated file of that shape. The constructor builds the menus and controls,
 * translates them when the language is English, prefills 5 by 5 and shows the current folder. Done
 * runs CreateFile. CreateFile checks rows, then columns, then the name, then the folder. It shows
 * the first failure in ErrorLabel and stops. On success it sets DialogResult to OK, so the caller
 * can read FileName and SavePath. Changing the folder updates both savePath and Config.InitDir.
 */
using System;
using System.IO;
using System.Text;
using System.Drawing;
using System.Windows.Forms;

using SPExcel;

namespace SPExcel
{
	internal class NewFile : System.Windows.Forms.Form
	{
		#region Controls
        private System.Windows.Forms.MainMenu mainMenu1;
        private System.Windows.Forms.MenuItem mnuCancel;
        private System.Windows.Forms.MenuItem mnuDone;
        private System.Windows.Forms.Label RowsLabel;
        private System.Windows.Forms.ComboBox RowsTb;
        private System.Windows.Forms.ComboBox ColsTb;
        /// <summary>
        /// Set only by CreateFile, lower-cased and given a .csv suffix when needed, so it stays
        /// null until Done is first chosen and is meaningful to callers only after an OK result.
        /// </summary>
        private string fileName;
        private Label FileNameLabel;
        private Label ColumnsLabel;
        private TextBox FileNameBox;
        private Label FolderLabel;
        private MenuItem menuMenu;
        private MenuItem menuChangeFldr;
        private Label ErrorLabel;

        private void InitializeObjects()
        {
            this.FileNameBox = new System.Windows.Forms.TextBox();
            this.FileNameLabel = new System.Windows.Forms.Label();
            this.RowsLabel = new System.Windows.Forms.Label();
            this.ColumnsLabel = new System.Windows.Forms.Label();
            this.FolderLabel = new System.Windows.Forms.Label();
            this.RowsTb = new System.Windows.Forms.ComboBox();
            this.ColsTb = new System.Windows.Forms.ComboBox();
            this.ErrorLabel = new System.Windows.Forms.Label();
            
            // FileNameBox
            this.FileNameBox.Font = new System.Drawing.Font("Nina", 9F, System.Drawing.FontStyle.Regular);
            this.FileNameBox.Bounds = new System.Drawing.Rectangle(72, 79, 96, 22);
            this.FileNameBox.Text = "File1.csv";
            
            // FileNameLabel
            this.FileNameLabel.Font = new System.Drawing.Font("Nina", 9F, System.Drawing.FontStyle.Regular);
            this.FileNameLabel.Bounds = new System.Drawing.Rectangle(8, 80, 56, 16);
            this.FileNameLabel.Text = "Nom :";

            // RowsLabel
            this.RowsLabel.Font = new System.Drawing.Font("Nina", 9F, System.Drawing.FontStyle.Regular);
            this.RowsLabel.Bounds = new System.Drawing.Rectangle(8, 8, 64, 22);
            this.RowsLabel.Text = "Lignes :";

            // ColumnsLabel
            this.ColumnsLabel.Font = new System.Drawing.Font("Nina", 9F, System.Drawing.FontStyle.Regular);
            this.ColumnsLabel.Bounds = new System.Drawing.Rectangle(8, 32, 64, 22);
            this.ColumnsLabel.Text = "Colonnes :";
            
            // FolderLabel
            this.FolderLabel.Font = new System.Drawing.Font("Nina", 9F, System.Drawing.FontStyle.Regular);
            this.FolderLabel.Bounds = new System.Drawing.Rectangle(9, 112, 159, 32);
            this.FolderLabel.Text = "Chemin :";
            
            // RowsTb 
            this.RowsTb.Font = new System.Drawing.Font("Nina", 9F, System.Drawing.FontStyle.Regular);
            this.RowsTb.Items.Add("5");
            this.RowsTb.Items.Add("10");
            this.RowsTb.Items.Add("15");
            this.RowsTb.Items.Add("20");
            this.RowsTb.Items.Add("25");
            this.RowsTb.Items.Add("50");
            this.RowsTb.Items.Add("100");
            this.RowsTb.Items.Add("200");
            // The list entries are only suggestions, because the combo text stays editable and
            // CreateFile parses whatever text is there.
            this.RowsTb.Bounds = new System.Drawing.Rectangle(72, 7, 60, 22);

            // ColsTb
            this.ColsTb.Font = new System.Drawing.Font("Nina", 9F, System.Drawing.FontStyle.Regular);
            this.ColsTb.Items.Add("5");
            this.ColsTb.Items.Add("10");
            this.ColsTb.Items.Add("15");
            this.ColsTb.Items.Add("20");
            this.ColsTb.Items.Add("30");
            this.ColsTb.Items.Add("40");
            this.ColsTb.Items.Add("50");
            this.ColsTb.Bounds = new System.Drawing.Rectangle(72, 31, 60, 22);

            // ErrorLabel
            this.ErrorLabel.Font = new System.Drawing.Font("Nina", 9F, System.Drawing.FontStyle.Regular);
            this.ErrorLabel.ForeColor = System.Drawing.Color.Red;
            this.ErrorLabel.Bounds = new System.Drawing.Rectangle(8, 144, 152, 22);
            this.ErrorLabel.TextAlign = ContentAlignment.TopCenter;  

            // NewFile
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.ClientSize = new System.Drawing.Size(170, 175);
            // Setting Parent is what adds each control to the form, so a control skipped here
            // never appears.
            this.ErrorLabel.Parent = this;
            this.RowsLabel.Parent = this;
            this.RowsTb.Parent = this;
            this.ColumnsLabel.Parent = this;
            this.ColsTb.Parent = this;
            this.FileNameLabel.Parent = this;
            this.FileNameBox.Parent = this;
            this.FolderLabel.Parent = this;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Text = "Nouveau fichier";
        }

        /// <summary>
        /// Cancel sits at the top level, while Done and Change folder sit under the Menu item.
        /// </summary>
        private void InitializeMenus()
        {
            this.mainMenu1 = new MainMenu();
            this.mnuCancel = new System.Windows.Forms.MenuItem();
            this.menuMenu = new System.Windows.Forms.MenuItem();
            this.mnuDone = new System.Windows.Forms.MenuItem();
            this.menuChangeFldr = new MenuItem();

            // mainMenu1
            this.mainMenu1.MenuItems.Add(this.mnuCancel);
            this.mainMenu1.MenuItems.Add(this.menuMenu);

            // mnuCancel
            this.mnuCancel.Text = "Annuler";
            this.mnuCancel.Click += new System.EventHandler(mnuCancel_Click);
     
            // menuMenu
            this.menuMenu.MenuItems.Add(this.mnuDone);
            this.menuMenu.MenuItems.Add(this.menuChangeFldr);
            this.menuMenu.Text = "Menu";

            // mnuDone
            this.mnuDone.Text = "Terminé";
            this.mnuDone.Click += new System.EventHandler(mnuDone_Click);

            // menuChangeFldr
            this.menuChangeFldr.Text = "Changer dossier";
            this.menuChangeFldr.Click += new System.EventHandler(menuChangeFldr_Click);


            this.Menu = mainMenu1;
        }
		#endregion

		#region Properties and variables
        
        /// <summary>
        /// Taken from Config.InitDir when the form is built, so a folder picked in an earlier
        /// dialog becomes the default here.
        /// </summary>
        private string savePath = Config.InitDir;

        #endregion

        #region Constructor
        public NewFile()
        {
            // Both initializers must run before TranslateForm and Prefill, which write to the
            // controls and menu items they create.
            InitializeMenus();
            InitializeObjects();

            if (Config.CurrentLanguage == "en")
            {
                TranslateForm();
            }
            Prefill();
            // Runs after any translation so the label always ends with the folder, because
            // TranslateForm sets the label prefix alone.
            this.FolderLabel.Text = Tools.GetText("NewFileForm.FolderLabel") + " " + savePath;
        }

        #endregion

        #region Methods
        public string FileName
        {
            get
            {
                return this.fileName;
            }
        }

        public string SavePath
        {
            get
            {
                return this.savePath;
            }
        }

        /// <summary>
        /// The Cancel and Done captions reuse keys from the folder browser form rather than keys of
        /// their own.
        /// </summary>
        private void TranslateForm()
        {
            this.mnuCancel.Text = Tools.GetText("FolderBrowserForm.mnuCancel");
            this.mnuDone.Text = Tools.GetText("FolderBrowserForm.mnuDone");
            this.menuChangeFldr.Text = Tools.GetText("NewFileForm.menuChangeFldr");
            this.RowsLabel.Text = Tools.GetText("NewFileForm.RowsLabel");
            this.ColumnsLabel.Text = Tools.GetText("NewFileForm.ColumnsLabel");
            this.FileNameLabel.Text = Tools.GetText("NewFileForm.FileNameLabel");
            this.FolderLabel.Text = Tools.GetText("NewFileForm.FolderLabel");
            this.Text = Tools.GetText("NewFileForm.Text");
        }

		/// <summary>
		/// Fills both combos with 5 so the dialog opens on a valid 5 by 5 size; any exception is
		/// ignored.
		/// </summary>
		private void Prefill()
		{
			try
			{
				RowsTb.Text = "5";
				ColsTb.Text = "5";
			}
			catch
			{
			}
		}

        /// <summary>
        /// Each check writes a localized message, focuses the offending control where there is one,
        /// and returns, so at most one error shows and no file is written until all checks pass.
        /// </summary>
        private void CreateFile()
        {
            // Clears the message from a previous failed attempt before the checks run again.
            ErrorLabel.Text = "";
            fileName = FileNameBox.Text.ToLower();
            int Rows, Cols;

            // On controle les saisies
            
            // rows
            try
            {
                // int.Parse throws on empty text, non-digits or a value outside the int range, and
                // each case lands in the catch below with the same rows message.
                Rows = int.Parse(RowsTb.Text);
            }
            catch
            {
                ErrorLabel.Text = Tools.GetText("NewFileForm.ErrorRows");
                RowsTb.Focus();
                return;
            }
            // On vérifie que la valeur est supérieure ou égale à 1
            if (Rows < 1)
            {
                ErrorLabel.Text = Tools.GetText("NewFileForm.ErrorRows");
                RowsTb.Focus();
                return;
            }

            // Cols
            try
            {
                Cols = int.Parse(ColsTb.Text);
            }
            catch
            {
                ErrorLabel.Text = Tools.GetText("NewFileForm.ErrorCols");
                ColsTb.Focus();
                return;
            }
            // On vérifie que la valeur est supérieure ou égale à 1
            if (Cols < 1)
            {
                ErrorLabel.Text = Tools.GetText("NewFileForm.ErrorCols");
                ColsTb.Focus();
                return;
            }


            //file name
            if (fileName == null || fileName.Length == 0)
            {
                ErrorLabel.Text = Tools.GetText("NewFileForm.ErrorFile");
                FileNameBox.Focus();
                return;
            }
            // The test looks for ".csv" anywhere in the name. "report" becomes "report.csv", but
            // "data.csv.bak" is kept as is.
            if (fileName.IndexOf(".csv") == -1)
                fileName = fileName + ".csv";

            //folder
            if (savePath.Length == 0)
            {
                // No control is focused here, because the folder is changed only through the menu.
                ErrorLabel.Text = Tools.GetText("NewFileForm.ErrorPath");
                return;
            }

            try
            {
                StreamWriter SW;
                // CreateNew refuses an existing file of the same name, which lands in the catch.
                SW = new StreamWriter(new FileStream(savePath + @"\" + fileName, FileMode.CreateNew));
                // Each of the Rows lines holds Cols - 1 separators, so Rows 2 and Cols 3 write two
                // lines of ";;", and Cols 1 writes empty lines.
                for (int j = 0; j < Rows; j++)
                {
                    StringBuilder newline = new StringBuilder();
                    for (int i = 1; i < Cols; i++)
                    {
                        newline.Append(";");
                    }
                    SW.WriteLine(newline.ToString());
                }
                SW.Close();

                // Setting DialogResult on a modal form closes it and returns OK to ShowDialog.
                this.DialogResult = DialogResult.OK;
            }
            catch
            {
                // Any failure while opening or writing, including a name that already exists,
                // leaves the dialog open with this message.
                ErrorLabel.Text = Tools.GetText("NewFileForm.ErrorCreateFile");
            }
        }
        #endregion

        #region Events
        private void mnuDone_Click(object sender, System.EventArgs e)
        {
            CreateFile();        
        }

        private void mnuCancel_Click(object sender, System.EventArgs e)
        {
            this.ErrorLabel.Text = "";
            // Closes the dialog with Cancel, so callers should ignore FileName and SavePath.
            this.DialogResult = DialogResult.Cancel;
        }

        private void menuChangeFldr_Click(object sender, EventArgs e)
        {
            // The wait cursor covers only the construction of the browser, and is reset before the
            // browser is shown.
            Cursor.Current = Cursors.WaitCursor;
            FolderBrowser FB = new FolderBrowser();
            Cursor.Current = Cursors.Default;
            FB.FoldersOnly = true;
            FB.Reset();

            if (FB.ShowDialog() == DialogResult.OK)
            {
                savePath = FB.SelectedPath;
                this.FolderLabel.Text = Tools.GetText("NewFileForm.FolderLabel") + " " + savePath;
                // Written back to the shared config so the next NewFile dialog starts in this
                // folder.
                Config.InitDir = savePath;
            }

            // Disposed on both the OK and the cancel path once the selected path has been read.
            FB.Dispose();
        }
        #endregion
    }
}
