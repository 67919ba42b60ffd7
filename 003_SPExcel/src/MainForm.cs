/*
 * Shows a CSV file as a small spreadsheet whose cells may hold formulas starting with "=". Each
 * file is read twice through CSVDataAdapter, into a "Formulas" table and a "Values" table in one
 * DataSet. The visible grid MyDg shows Values, and the hidden grid MyFormulaDg is bound to
 * Formulas and serves only as an indexer for the raw text. Editing goes through EditBox: SaveCell
 * stores the raw text in Formulas, recomputes every formula cell into Values through
 * FunctionParsing and Evaluator, and saving writes only the Formulas table back. Header mode,
 * language and the three recent paths live in the static Config, which is loaded at start and
 * saved on exit.
 */
namespace SPExcel
{
	using System;
	using System.Drawing;
	using System.Windows.Forms;
	using System.Data;
	using System.IO;
	using System.Resources;

	public class MainForm : System.Windows.Forms.Form
	{
		#region Declares

		/// <summary>
		/// Adapter created by DisplayCsv for the open path; SaveFile writes through it, so it must
		/// match the file currently shown.
		/// </summary>
		private CSVDataAdapter da;
		/// <summary>
		/// Holds the two tables "Formulas" (raw cell text) and "Values" (computed results), which
		/// every edit keeps the same shape.
		/// </summary>
		private DataSet ds;
		/// <summary>
		/// Zero-based grid position cached by SelectionChanged; SaveCell writes to this position,
		/// not to whatever MyDg reports at save time.
		/// </summary>
		private int curRow,curCol;
		private System.Windows.Forms.MainMenu mainMenu;
		private System.Windows.Forms.MenuItem menuOpen;
		private System.Windows.Forms.DataGrid MyDg;
		/// <summary>
		/// Never shown; it is bound to the Formulas table so that its indexer reads and writes raw
		/// formulas at the same row and column as MyDg.
		/// </summary>
		private System.Windows.Forms.DataGrid MyFormulaDg;
		private System.Windows.Forms.MenuItem menuHeader;
		private System.Windows.Forms.MenuItem menuRight;
		private System.Windows.Forms.MenuItem menuWithHeaders;
		private System.Windows.Forms.MenuItem menuWithoutHeaders;
		private System.Windows.Forms.MenuItem menuLanguage;
		private System.Windows.Forms.MenuItem menuFrench;
		private System.Windows.Forms.MenuItem menuFunctions;
		private System.Windows.Forms.PictureBox BackPicture;
		private System.Windows.Forms.Label label1;
		private System.Windows.Forms.Label TheURL;
		private System.Windows.Forms.MenuItem menuSave;
		private System.Windows.Forms.MenuItem menuEnglish;
		private System.Windows.Forms.MenuItem menuNewLine;
		private System.Windows.Forms.MenuItem menuDelLine;
		private System.Windows.Forms.MenuItem menuNewCol;
		private System.Windows.Forms.MenuItem menuDelCol;
		private System.Windows.Forms.MenuItem menuEditCell;
		private System.Windows.Forms.MenuItem menuNewFile;
		private System.Windows.Forms.Panel EditPanel;
		private System.Windows.Forms.MenuItem menuLeft;
		private System.Windows.Forms.MenuItem menuClose;
		private System.Windows.Forms.TextBox EditBox;
		private System.Windows.Forms.Label CurrentCell;
		private System.Windows.Forms.MenuItem menuFile;
		private System.Windows.Forms.MenuItem menuEdit;
		private System.Windows.Forms.Label CopiedText;
		private System.Windows.Forms.MenuItem menuCopy;
		private System.Windows.Forms.MenuItem menuPaste;
		private System.Windows.Forms.Timer MyTimer;
		/// <summary>
		/// Current file; setting Path decides what Loaded reports to DisplayCsv, and Modified
		/// drives the save prompt.
		/// </summary>
		private CustomFile myFile;
		private System.Windows.Forms.MenuItem menuRecent;
		private System.Windows.Forms.MenuItem menuRecent1;
		private System.Windows.Forms.MenuItem menuRecent2;
		private System.Windows.Forms.MenuItem menuRecent3;

		#endregion
		
		#region Functions Declarations

		/// <summary>
		/// Bracketed reference such as "[1:3]" taken from the CurrentCell label by Copy and
		/// inserted by Paste.
		/// </summary>
		private string selectedCell = "";
		#endregion

		#region Main

		private static void Main(string[] args)
		{
			// Command-line arguments reach the constructor, which may open a file from them.
			Application.Run(new MainForm(args));
		}

		#endregion
		
		/// <summary>
		/// Initialisation de la page
		/// </summary>
		/// <param name="args">Arguments passés sur le programme</param>
		public MainForm(string[] args)
		{
			// The menus must exist before InitializeObjects and Config.Load, because later steps
			// set their text, enabled state and check marks.
			InitializeMenus();
			InitializeObjects();
			// Config is loaded after myFile is created, because initializeRecentMenus reads both.
			Config.Load();

			this.initializeRecentMenus();
			
			// The menus are built with French text, so they are translated only for another
			// language.
			if(Config.CurrentLanguage != "fr")
			{
				this.TranslateForm();
			}

			this.CheckMenus();

			if(args.Length!=0)
			{
				// Arguments are joined with spaces, so a path containing spaces that the shell
				// split into several arguments is put back together, e.g. {"My", "data.csv"} gives
				// "My data.csv".
				myFile.Path= String.Join(" ",args).Trim();
				DisplayCsv();
			}
		}

		/// <summary>
		/// Builds the two soft-key menus: the left one quits and the right one holds every command.
		/// Items that need an open file start disabled, and DisplayCsv enables them.
		/// </summary>
		private void InitializeMenus()
		{
			this.mainMenu = new System.Windows.Forms.MainMenu();
			this.menuLeft = new System.Windows.Forms.MenuItem();
			this.menuRight = new System.Windows.Forms.MenuItem();
			this.menuFile = new System.Windows.Forms.MenuItem();
			this.menuOpen = new System.Windows.Forms.MenuItem();
			this.menuClose = new System.Windows.Forms.MenuItem();
			this.menuNewFile = new System.Windows.Forms.MenuItem();
			this.menuSave = new System.Windows.Forms.MenuItem();
			this.menuEdit = new System.Windows.Forms.MenuItem();
			this.menuEditCell = new System.Windows.Forms.MenuItem();
			this.menuNewLine = new System.Windows.Forms.MenuItem();
			this.menuDelLine = new System.Windows.Forms.MenuItem();
			this.menuNewCol = new System.Windows.Forms.MenuItem();
			this.menuDelCol = new System.Windows.Forms.MenuItem();
			this.menuHeader = new System.Windows.Forms.MenuItem();
			this.menuWithHeaders = new System.Windows.Forms.MenuItem();
			this.menuWithoutHeaders = new System.Windows.Forms.MenuItem();
			this.menuLanguage = new System.Windows.Forms.MenuItem();
			this.menuFrench = new System.Windows.Forms.MenuItem();
			this.menuEnglish = new System.Windows.Forms.MenuItem();
			this.menuCopy = new System.Windows.Forms.MenuItem();
			this.menuPaste = new System.Windows.Forms.MenuItem();
			this.menuFunctions = new System.Windows.Forms.MenuItem();
			this.menuRecent = new System.Windows.Forms.MenuItem();
			this.menuRecent1 = new System.Windows.Forms.MenuItem();
			this.menuRecent2 = new System.Windows.Forms.MenuItem();
			this.menuRecent3 = new System.Windows.Forms.MenuItem();

			this.mainMenu.MenuItems.Add(this.menuLeft);
			this.mainMenu.MenuItems.Add(this.menuRight);

			this.menuLeft.Text = "Quitter";

			this.menuRight.MenuItems.Add(this.menuFile);
			this.menuRight.MenuItems.Add(this.menuFunctions);
			this.menuRight.MenuItems.Add(this.menuEdit);
			this.menuRight.MenuItems.Add(this.menuHeader);
			this.menuRight.MenuItems.Add(this.menuLanguage);
			this.menuRight.MenuItems.Add(this.menuCopy);
			this.menuRight.MenuItems.Add(this.menuPaste);

			this.menuRight.Text = "Menu";


			this.menuFile.MenuItems.Add(this.menuRecent);
			this.menuFile.MenuItems.Add(this.menuOpen);
			this.menuFile.MenuItems.Add(this.menuClose);
			this.menuFile.MenuItems.Add(this.menuNewFile);
			this.menuFile.MenuItems.Add(this.menuSave);

			this.menuFile.Text = "Fichier";

			this.menuRecent.MenuItems.Add(this.menuRecent1);
			this.menuRecent.MenuItems.Add(this.menuRecent2);
			this.menuRecent.MenuItems.Add(this.menuRecent3);

			this.menuRecent.Text = "Documents récents";

			this.menuOpen.Text = "Ouvrir";

			this.menuClose.Enabled = false;
			this.menuClose.Text = "Fermer";

			this.menuNewFile.Text = "Nouveau";

			this.menuSave.Enabled = false;
			this.menuSave.Text = "Enregistrer";

			this.menuFunctions.Text = "Fonctions";
			this.menuFunctions.Enabled = false;

			//Edit
			this.menuEdit.Enabled = false;
			this.menuEdit.MenuItems.Add(this.menuEditCell);
			this.menuEdit.MenuItems.Add(this.menuNewLine);
			this.menuEdit.MenuItems.Add(this.menuDelLine);
			this.menuEdit.MenuItems.Add(this.menuNewCol);
			this.menuEdit.MenuItems.Add(this.menuDelCol);
			this.menuEdit.Text = "Edition";

			this.menuEditCell.Text = "Editer cellule";

			this.menuNewLine.Text = "Nouv. ligne";

			this.menuDelLine.Text = "Suppr. ligne";

			this.menuNewCol.Text = "Nouv. colonne";

			this.menuDelCol.Text = "Suppr. colonne";


			this.menuHeader.MenuItems.Add(this.menuWithHeaders);
			this.menuHeader.MenuItems.Add(this.menuWithoutHeaders);
			// The "\t2" and "\t3" suffixes show the digit keys that MyDg_KeyDown maps to the
			// header toggle and to Copy.
			this.menuHeader.Text = "Entêtes\t2";
			this.menuHeader.Enabled = false;



			this.menuWithHeaders.Text = "Oui";
			this.menuWithoutHeaders.Text = "Non";

			this.menuLanguage.MenuItems.Add(this.menuFrench);
			this.menuLanguage.MenuItems.Add(this.menuEnglish);
			this.menuLanguage.Text = "Langue";

			this.menuFrench.Text="Français";
			this.menuEnglish.Text="English";

			this.menuCopy.Text="Copier\t3";
			this.menuCopy.Enabled=false;
			this.menuPaste.Enabled=false;
			this.menuPaste.Text="Coller";

			this.Menu=this.mainMenu;

			this.menuLeft.Click += new System.EventHandler(this.menuLeft_Click);

			this.menuOpen.Click += new System.EventHandler(this.menuOpen_Click);
			this.menuRecent1.Click +=new EventHandler(this.menuRecent1_Click);
			this.menuRecent2.Click +=new EventHandler(this.menuRecent2_Click);
			this.menuRecent3.Click +=new EventHandler(this.menuRecent3_Click);
			this.menuClose.Click += new System.EventHandler(this.menuClose_Click);
			this.menuNewFile.Click += new System.EventHandler(this.menuNewFile_Click);
			this.menuSave.Click += new System.EventHandler(this.menuSave_Click);
			this.menuFunctions.Click += new System.EventHandler(this.menuFunctions_Click);
			   
			this.menuEditCell.Click += new System.EventHandler(this.menuEditCell_Click);
			this.menuNewLine.Click += new System.EventHandler(this.menuNewLine_Click);
			this.menuDelLine.Click += new System.EventHandler(this.menuDelLine_Click);
			this.menuNewCol.Click += new System.EventHandler(this.menuNewCol_Click);
			this.menuDelCol.Click += new System.EventHandler(this.menuDelCol_Click);

			this.menuWithHeaders.Click += new System.EventHandler(this.menuWithHeaders_Click);
			this.menuWithoutHeaders.Click += new System.EventHandler(this.menuWithoutHeaders_Click);

			this.menuFrench.Click += new System.EventHandler(this.menuFrench_Click);
			this.menuEnglish.Click += new System.EventHandler(this.menuEnglish_Click);

			this.menuCopy.Click += new System.EventHandler(this.menuCopy_Click);
			this.menuPaste.Click += new System.EventHandler(this.menuPaste_Click);
		}

		/// <summary>
		/// Keeps a most-recent-first list of three paths in Config, then shows each non-empty entry
		/// as its file name. Example: with A, B, C in slots 1 to 3, opening C gives C, A, B;
		/// opening a new D gives D, A, B, so the oldest entry drops out; opening A changes nothing.
		/// </summary>
		private void initializeRecentMenus()
		{
			// Nothing moves when no file is loaded, or when the file is already first.
			if(myFile.Loaded && myFile.Path!=Config.Recent1)
			{
				if(myFile.Path==Config.Recent2)
				{
					Config.Recent2=Config.Recent1;
					Config.Recent1=myFile.Path;
				}
				else if(myFile.Path==Config.Recent3)
				{
					Config.Recent3=Config.Recent2;
					Config.Recent2=Config.Recent1;
					Config.Recent1=myFile.Path;
				}
				else
				{
					Config.Recent3=Config.Recent2;
					Config.Recent2=Config.Recent1;
					Config.Recent1=myFile.Path;
				}

			}
			if(Config.Recent1.Length==0 | Config.Recent1==null)
			{
				this.menuRecent1.Enabled=false;
			}
			else
			{
				this.menuRecent1.Enabled=true;
				// Only the part after the last backslash is shown, e.g. "\My Documents\a.csv"
				// gives "a.csv"; with no backslash, LastIndexOf gives -1 and the whole string is
				// kept.
				this.menuRecent1.Text=Config.Recent1.Substring(Config.Recent1.LastIndexOf(@"\")+1);
			}
			if(Config.Recent2.Length==0 | Config.Recent2==null)
			{
				this.menuRecent2.Enabled=false;
			}
			else
			{
				this.menuRecent2.Enabled=true;
				this.menuRecent2.Text=Config.Recent2.Substring(Config.Recent2.LastIndexOf(@"\")+1);
			}
			if(Config.Recent3.Length==0 | Config.Recent3==null)
			{
				this.menuRecent3.Enabled=false;
			}
			else
			{
				this.menuRecent3.Enabled=true;
				this.menuRecent3.Text=Config.Recent3.Substring(Config.Recent3.LastIndexOf(@"\")+1);
			}
		}

		/// <summary>
		/// Creates the controls and places them under EditPanel or the form, then wires the events.
		/// myFile is created here, and the constructor relies on it before it reads any path.
		/// </summary>
		private void InitializeObjects()
		{
			this.EditPanel = new System.Windows.Forms.Panel();
			this.MyDg = new System.Windows.Forms.DataGrid();
			this.MyFormulaDg = new System.Windows.Forms.DataGrid();
			System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(MainForm));
			this.BackPicture = new System.Windows.Forms.PictureBox();
			this.label1 = new System.Windows.Forms.Label();
			this.TheURL = new System.Windows.Forms.Label();
			this.CopiedText = new System.Windows.Forms.Label();
			this.CurrentCell = new System.Windows.Forms.Label();
			this.EditBox = new System.Windows.Forms.TextBox();
			this.MyTimer = new System.Windows.Forms.Timer();

			// Both grids share the same bounds, and only MyDg is shown.
			MyFormulaDg.Visible = false;

			this.BackPicture.Image = (System.Drawing.Image)(resources.GetObject("BackPicture.Image"));

			this.label1.Text = "Spreadsheet SP v1.2";
			this.label1.TextAlign = System.Drawing.ContentAlignment.TopCenter;

			this.TheURL.Font = new System.Drawing.Font("Nina", 9F, System.Drawing.FontStyle.Regular);
			this.TheURL.ForeColor = System.Drawing.Color.Black;
			this.TheURL.Text = "http://www.sample-vendor.example \n © Copyright - Sample Vendor \n Freeware";
			this.TheURL.TextAlign = System.Drawing.ContentAlignment.TopCenter;

			this.EditPanel.BackColor = System.Drawing.Color.Gainsboro;
			this.EditPanel.Visible = false;

			// Everything that needs an open file sits on EditPanel, so DisplayCsv can show or hide
			// all of it with one Visible flag.
			this.CopiedText.Parent = this.EditPanel;
			this.CurrentCell.Parent = this.EditPanel;
			this.EditBox.Parent = this.EditPanel;
			this.MyDg.Parent = this.EditPanel;
			this.MyFormulaDg.Parent = this.EditPanel;

			this.CopiedText.ForeColor=System.Drawing.Color.Red;
			this.CopiedText.Text="Copié";
			this.CopiedText.TextAlign=System.Drawing.ContentAlignment.TopCenter;
			this.CopiedText.Visible=false;

			this.CurrentCell.Font = new System.Drawing.Font("Nina", 9F, System.Drawing.FontStyle.Regular);	
			this.EditBox.Font = new System.Drawing.Font("Nina", 9F, System.Drawing.FontStyle.Regular);	
			this.EditBox.Text = "";

			// In milliseconds: the "copied" label stays visible for half a second before
			// MyTimer_Tick hides it.
			this.MyTimer.Interval=500;

			this.EditPanel.Parent = this;

			this.TheURL.Parent = this;
			this.label1.Parent = this;
			this.BackPicture.Parent = this;
			this.Text = "Spreadsheet SP";

			myFile = new CustomFile();

			this.MyDg.KeyDown += new System.Windows.Forms.KeyEventHandler(this.MyDg_KeyDown);
			this.EditBox.LostFocus +=new EventHandler(EditBox_LostFocus);
			this.EditBox.GotFocus +=new EventHandler(EditBox_GotFocus);
			this.EditBox.KeyDown +=new KeyEventHandler(EditBox_KeyDown);
			
			this.MyTimer.Tick +=new EventHandler(MyTimer_Tick);
			
			this.Resize +=new EventHandler(MainForm_Resize);
			// The desktop raises no Resize at start, and grid moves do not all pass through KeyDown.
			MainForm_Resize(this, EventArgs.Empty);
			this.MyDg.CurrentCellChanged += delegate { SelectionChanged(); };
			this.MyDg.ReadOnly = true;
			// Keys typed on a cell reach its edit box, not MyDg.KeyDown, on the desktop.
			this.KeyPreview = true;
			// Forwards form-level key presses to the grid handler only while the grid or its cell
			// editor has focus, so typing in EditBox is left alone.
			this.KeyDown += delegate(object o, KeyEventArgs e) { if(MyDg.ContainsFocus) MyDg_KeyDown(MyDg, e); };
		}

		/// <summary>
		/// Method to set the portrait mode.
		/// </summary>
		private void Portrait()
		{
			MyDg.Bounds = new Rectangle(0,24,176,152);
			MyFormulaDg.Bounds = new Rectangle(0,24,176,152);
			BackPicture.Bounds = new Rectangle(0,48,176,63);
			label1.Bounds = new Rectangle(8,16,160,22);
			TheURL.Bounds = new Rectangle(8,120,160,48);
			EditPanel.Bounds = new Rectangle(0,0,176,176);

			CopiedText.Bounds = new Rectangle(56,80,72,22);
			CurrentCell.Bounds = new Rectangle(0,3,40,16);
			EditBox.Bounds = new Rectangle(40,0,136,22);
		}

		/// <summary>
		/// Method to set the lanscape mode.
		/// </summary>
		private void Landscape()
		{
			MyDg.Bounds = new Rectangle(0,24,176,152);
			MyFormulaDg.Bounds = new Rectangle(0,24,176,152);
			BackPicture.Bounds = new Rectangle(0,48,176,63);
			label1.Bounds = new Rectangle(8,16,160,22);
			TheURL.Bounds = new Rectangle(8,120,160,48);
			EditPanel.Bounds = new Rectangle(0,0,176,176);

			CopiedText.Bounds = new Rectangle(56,80,72,22);
			CurrentCell.Bounds = new Rectangle(0,3,40,16);
			EditBox.Bounds = new Rectangle(40,0,136,22);
		}

		/// <summary>
		/// Libérer les ressources
		/// </summary>
		/// <param name="disposing"></param>
		protected override void Dispose( bool disposing )
		{
			base.Dispose( disposing );
		}

		/// <summary>
		/// Changement de langue
		/// </summary>
		private void TranslateForm()
		{
			this.menuLeft.Text = Tools.GetText("MainForm.menuExit");
			this.menuRight.Text = Tools.GetText("MainForm.menuMenu");
			this.menuFile.Text = Tools.GetText("MainForm.menuFile");
			
			this.menuRecent.Text = Tools.GetText("menuRecent.Text");
			this.menuOpen.Text = Tools.GetText("MainForm.menuOpen");
			this.menuClose.Text = Tools.GetText("MainForm.menuClose");
			this.menuNewFile.Text = Tools.GetText("MainForm.menuNewFile");
			this.menuSave.Text = Tools.GetText("MainForm.menuSave");
			this.menuFunctions.Text = Tools.GetText("MainForm.menuFunctions");
			
			this.menuEdit.Text = Tools.GetText("MainForm.menuEdit");

			this.menuCopy.Text = Tools.GetText("MainForm.menuCopy") + "\t3";
			this.menuPaste.Text = Tools.GetText("MainForm.menuPaste");

			this.menuEditCell.Text = Tools.GetText("MainForm.menuEditCell");
			this.menuNewLine.Text = Tools.GetText("MainForm.menuNewLine");
			this.menuDelLine.Text = Tools.GetText("MainForm.menuDelLine");
			this.menuNewCol.Text = Tools.GetText("MainForm.menuNewCol");
			this.menuDelCol.Text = Tools.GetText("MainForm.menuDelCol");

			this.menuHeader.Text = Tools.GetText("MainForm.menuHeader") + "\t2";
			this.menuWithoutHeaders.Text = Tools.GetText("MainForm.menuWithoutHeaders");
			this.menuWithHeaders.Text = Tools.GetText("MainForm.menuWithHeaders");
			this.menuLanguage.Text = Tools.GetText("MainForm.menuLanguage");

			this.CopiedText.Text = Tools.GetText("MainForm.CopiedText");			
		}

		/// <summary>
		/// Initialisation du fichier CSV
		/// </summary>
		private void DisplayCsv()
		{
			System.Windows.Forms.Cursor.Current = Cursors.WaitCursor;

			if(myFile.Loaded)
			{
				EditPanel.Visible=true;
				menuSave.Enabled = true;
				menuClose.Enabled = true;
				menuEdit.Enabled = true;
				menuHeader.Enabled = true;
				menuFunctions.Enabled = true;
				menuCopy.Enabled = true;
				this.Text= myFile.Name;

				ds = new DataSet("CsvData");

				try
				{
					// Config.Headers is passed at construction, so changing the header mode takes
					// effect only through a fresh DisplayCsv.
					da = new CSVDataAdapter(myFile.Path , Config.Headers);
				}
				catch
				{
					System.Windows.Forms.MessageBox.Show(Tools.GetText("MainForm.ErrorOpen"));
					// ds is already replaced, so the window goes back to its no-file state, as after Close.
					myFile.Path = "";
					DisplayCsv();
					return;
				}

				// The same file fills both tables, so before ComputeDataSet runs, Values holds the
				// raw text, formulas included.
				da.Fill(ds,"Formulas");
				da.Fill(ds,"Values");

				MyFormulaDg.DataSource = ds.Tables["Formulas"];
				MyDg.DataSource = ds.Tables["Values"];	

				// The grid stays hidden while ComputeDataSet rewrites formula cells one at a time.
				MyDg.Visible=false;
				ComputeDataSet(ds);
				MyDg.Visible=true;

				MyDg.Focus();

				// Refreshes EditBox and the position label for the grid's initial current cell.
				SelectionChanged();
			}
			else
			{
				EditPanel.Visible=false;
				menuSave.Enabled = false;
				menuClose.Enabled = false;
				menuEdit.Enabled = false;
				menuHeader.Enabled = false;
				menuFunctions.Enabled = false;
				menuCopy.Enabled = false;
				this.Text= "Spreadsheet SP";
			}
			
			System.Windows.Forms.Cursor.Current = Cursors.Default;
		}

		/// <summary>
		/// Mise à jour des valeurs des formules de la sreadsheet
		/// </summary>
		/// <param name="_ds"></param>
		/// <returns>Dataset avec les nouvelles valeurs des cellules</returns>
		private DataSet ComputeDataSet(DataSet _ds)
		{
			try
			{
				int ilen=_ds.Tables["Formulas"].Rows.Count;
				int jlen=_ds.Tables["Formulas"].Rows[0].ItemArray.Length;

				for(int i=0; i< ilen; i++)
				{
					for(int j=0; j<jlen; j++)
					{
						string s=MyFormulaDg[i,j].ToString();
						if(s.StartsWith("="))
						{
							MyDg[i,j] = ParseFormula(_ds, s);
						}
					}
				}
				return ds;
			}
			catch
			{
				return _ds;
			}
		}

		/// <summary>
		/// Parser et calculateur de formules d'une cellule
		/// </summary>
		/// <param name="_ds">Dataset liés aux formules et valeurs</param>
		/// <param name="_tempFormula">Formule a calculer</param>
		/// <returns>valeur calculée par la formule</returns>
		private string ParseFormula(DataSet _ds, string _tempFormula)
		{
			if(_tempFormula.IndexOf("=") == -1) return _tempFormula;
			string myFormula = _tempFormula.Substring(1);
			FunctionParsing parser = new FunctionParsing();
			parser.InputString = myFormula;
			parser.LinkedDataGrid = MyDg;
			parser.ParseAllFunctions();
			myFormula = parser.OutputString;
			if(!parser.WithDates)
			{
				Evaluator myEval = new Evaluator();
				try
				{
					myFormula = myEval.evaluate(myFormula);
				}
				catch{}
			}
			return myFormula;
		}

		/// <summary>
		/// Mise à jour du texte du contenu de la cellule couramment selectionnée
		/// </summary>
		private void SelectionChanged()
		{
			try
			{
				curRow = MyDg.CurrentCell.RowNumber;
				curCol = MyDg.CurrentCell.ColumnNumber;
				EditBox.Text= MyFormulaDg[curRow,curCol].ToString();
				int _row = this.curRow+1;
				int _col = this.curCol+1;
				this.CurrentCell.Text="[" + _row + ":" + _col + "]"; 
			}
			catch{}
		}

		/// <summary>
		/// Edition d'une cellule existante
		/// </summary>
		private void EditCell()
		{
			EditCell(string.Empty);
		}

		/// <summary>
		/// Edition d'une cellule existante
		/// </summary>
		/// <param name="_formula">Formule a ecrire dans le Textbox d'edition</param>
		private void EditCell(string _formula)
		{
			EditBox.Focus();
			EditBox.SelectionStart=EditBox.Text.Length;
			if(_formula.Length !=0)
				EditBox.Text+= _formula;
		}

		/// <summary>
		/// Enregistrement de la cellule éditée
		/// </summary>
		private void SaveCell()
		{
			try
			{
				string theFormula= EditBox.Text;
				string calcFormula= ParseFormula(ds, EditBox.Text);
				MyFormulaDg[curRow,curCol]= theFormula;
				MyDg[curRow,curCol]= calcFormula;
				ComputeDataSet(ds);
				this.myFile.Modified = true;
			}
			catch{}
		}

		/// <summary>
		/// Boite de dialogue demandant si l'utilisateur souhaite enregistrer avant de fermer
		/// </summary>
		private void SaveFileDialog()
		{
			if(this.myFile.Modified)
			{
				DialogResult result=MessageBox.Show(Tools.GetText("ConfirmSave"),"",MessageBoxButtons.YesNo,MessageBoxIcon.Question,MessageBoxDefaultButton.Button1);
				if (result==DialogResult.Yes)
				{
					SaveFile();
				}
			}			
		}

		/// <summary>
		/// Enregistrement du fichier csv
		/// </summary>
		private void SaveFile()
		{
			System.Windows.Forms.Cursor.Current = Cursors.WaitCursor;
			// Only the Formulas table is written, so the file keeps formulas rather than computed
			// values.
			ds.Tables["Formulas"].AcceptChanges();
			da.Update(ds,"Formulas"); 
			this.myFile.Modified=false;
			System.Windows.Forms.Cursor.Current = Cursors.Default;
		}

		/// <summary>
		/// Mise a jour des menus (cochés/uncheck, texte)
		/// </summary>
		private void CheckMenus()
		{
			this.menuWithHeaders.Checked = Config.Headers;
			this.menuWithoutHeaders.Checked = !Config.Headers;
			// Only "fr" and "en" set the check marks; any other value leaves them as they were.
			switch (Config.CurrentLanguage)
			{
				case "fr" :
					this.menuFrench.Checked = true;
					this.menuEnglish.Checked = false;
					break;
				case "en" :
					this.menuFrench.Checked = false;
					this.menuEnglish.Checked = true;
					break;
			}
		}

		/// <summary>
		/// Copie du texte des cellules
		/// </summary>
		private void Copy()
		{
			this.CopiedText.Visible=true;
			this.MyTimer.Enabled = true;
			// Only the position label is kept, e.g. "[2:1]", so Paste inserts a cell reference,
			// not the cell's value.
			this.selectedCell = this.CurrentCell.Text;
		}

		/// <summary>
		/// Collage de la cellule copiée dans la zone d'edition
		/// </summary>
		private void Paste()
		{
			// An empty EditBox becomes a new formula, e.g. "=[2:1]"; otherwise the reference is
			// inserted at the caret. The caret then moves to the end.
			int s = EditBox.SelectionStart;
			string temp = EditBox.Text;
			if(temp==null || temp.Length == 0)
			{
				EditBox.Text = "=" + this.selectedCell;
			}
			else
			{
				EditBox.Text = temp.Insert(s , this.selectedCell);
			}
			EditBox.SelectionStart = EditBox.Text.Length;
		}

		private void menuLeft_Click(object sender, System.EventArgs e)
		{
			// Config is saved after the save prompt, so the recent list, language and header mode
			// persist across runs.
			SaveFileDialog();
			Config.Save();
			Application.Exit();
		}
		
		private void menuOpen_Click(object sender, System.EventArgs e)
		{
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor;
			FolderBrowser openFile = new FolderBrowser();
			System.Windows.Forms.Cursor.Current = Cursors.Default;
			openFile.Filter="*.csv";
			openFile.FoldersOnly=false;
			openFile.Reset();

			if(openFile.ShowDialog() == System.Windows.Forms.DialogResult.OK)
			{
				myFile.Path = openFile.SelectedPath;
				DisplayCsv();
				// Keeps the folder part including its trailing backslash, e.g. "\Docs\a.csv" gives
				// "\Docs\". If the open failed, Path is "", which gives "".
				Config.InitDir=myFile.Path.Substring(0,myFile.Path.LastIndexOf(@"\")+1);
			}
			openFile.Dispose();

			// Runs even when the dialog is cancelled; it changes the list only if a file is loaded
			// and not already first.
			this.initializeRecentMenus();

		}

		private void menuClose_Click(object sender, System.EventArgs e)
		{
			SaveFileDialog();
			myFile.Path = "";
			DisplayCsv();
		}

		private void menuSave_Click(object sender, System.EventArgs e)
		{
			SaveFile();
		}

		private void menuNewFile_Click(object sender, System.EventArgs e)
		{
			SaveFileDialog();
			System.Windows.Forms.Cursor.Current = Cursors.WaitCursor;
			NewFile openFile = new NewFile();
			System.Windows.Forms.Cursor.Current = Cursors.Default;

			if(openFile.ShowDialog() == System.Windows.Forms.DialogResult.OK)
			{
				// The dialog's folder and file name are joined with a backslash.
				myFile.Path = openFile.SavePath + @"\" + openFile.FileName;
				// A new file starts without a header line, and CheckMenus below shows that.
				Config.Headers = false;
				DisplayCsv();
			}
			openFile.Dispose();
			this.CheckMenus();
			this.initializeRecentMenus();
		}

		private void menuCopy_Click(object sender, System.EventArgs e)
		{
			Copy();
		}

		private void menuPaste_Click(object sender, System.EventArgs e)
		{
			Paste();
		}

		private void menuEditCell_Click(object sender, System.EventArgs e)
		{
			EditCell();
		}

		private void menuNewLine_Click(object sender, System.EventArgs e)
		{
			// One empty string per column, added to both tables so that row indexes stay aligned
			// between Formulas and Values.
			string[] empty = new string[ds.Tables["Formulas"].Columns.Count];
			for(int i=0; i < ds.Tables["Formulas"].Columns.Count ; i++)
			{
				empty[i]="";
			}
			ds.Tables["Formulas"].Rows.Add(empty);
			ds.Tables["Values"].Rows.Add(empty);
			this.myFile.Modified=true;
		}

		private void menuDelLine_Click(object sender, System.EventArgs e)
		{
			int row = MyDg.CurrentCell.RowNumber;
			// The desktop grid keeps its current cell on a removed last row, so it steps back first.
			if(row > 0 && row == ds.Tables["Values"].Rows.Count-1) MyDg.CurrentRowIndex = row-1;
			ds.Tables["Formulas"].Rows[row].Delete();
			ds.Tables["Values"].Rows[row].Delete();
			// Both tables are committed, so a deleted row leaves both at once, as after menuNewCol_Click.
			ds.AcceptChanges();
			this.myFile.Modified=true;
		}

		private void menuNewCol_Click(object sender, System.EventArgs e)
		{
			// Unnamed columns are added to both tables so that column indexes stay aligned.
			ds.Tables["Formulas"].Columns.Add();
			ds.Tables["Values"].Columns.Add();
			int colCount= ds.Tables["Values"].Columns.Count;
			for(int i=0; i < ds.Tables["Values"].Rows.Count; i++)
			{
				// Only the Values side of the new last column is filled with empty strings,
				// through the grid indexer.
				this.MyDg[i,colCount-1]="";
			}			
			ds.AcceptChanges();
			this.myFile.Modified=true;
		}


		private void menuDelCol_Click(object sender, System.EventArgs e)
		{
			int col = MyDg.CurrentCell.ColumnNumber;
			// As for a row, the grid steps back off a last column before it is removed.
			if(col > 0 && col == ds.Tables["Values"].Columns.Count-1) MyDg.CurrentCell = new DataGridCell(MyDg.CurrentCell.RowNumber, col-1);
			// The column is removed from both tables at the same index, keeping the two grids
			// aligned.
			ds.Tables["Formulas"].Columns.RemoveAt(col);
			ds.Tables["Values"].Columns.RemoveAt(col);
			this.myFile.Modified=true;
		}

		private void menuWithHeaders_Click(object sender, System.EventArgs e)
		{
			// The file is reloaded from disk under the new setting, so the prompt is the only
			// chance to keep unsaved edits.
			SaveFileDialog();
			Config.Headers = true;
			DisplayCsv();
			CheckMenus();
		}

		private void menuWithoutHeaders_Click(object sender, System.EventArgs e)
		{
			SaveFileDialog();
			Config.Headers = false;
			DisplayCsv();
			CheckMenus();
		}

		private void menuFrench_Click(object sender, System.EventArgs e)
		{
			// The setting is stored before the texts are looked up, since TranslateForm reads the
			// current language through Tools.GetText.
			Config.CurrentLanguage = "fr";
			TranslateForm();
			CheckMenus();
		}

		private void menuEnglish_Click(object sender, System.EventArgs e)
		{
			Config.CurrentLanguage = "en";
			TranslateForm();
			CheckMenus();
		}

		private void menuFunctions_Click(object sender, System.EventArgs e)
		{
			Cursor.Current = Cursors.WaitCursor;
			Functions userForm = new Functions();
			Cursor.Current = Cursors.Default;
			if (userForm.ShowDialog() == System.Windows.Forms.DialogResult.OK)
			{
				string tmpFormula = userForm.FunctionCode;
				// Both placeholder forms become an empty reference "[:]", for the user to fill in.
				tmpFormula = tmpFormula.Replace("[x:y]","[:]");
				tmpFormula = tmpFormula.Replace("[m:n]","[:]");
				EditCell(tmpFormula);
			}
			userForm.Dispose();
		}

		private void EditBox_KeyDown(object sender, KeyEventArgs e)
		{
			switch (e.KeyCode) 
			{
				case Keys.Enter :
					// Marking Enter handled keeps it out of the text box. The cell is stored, and
					// focus goes back to the grid, so a second Enter opens the next edit.
					e.Handled=true;
					SaveCell();
					MyDg.Focus();
					break;
				default :
					e.Handled=false;
					break;
			}
		}
		private void MyDg_KeyDown(object sender, System.Windows.Forms.KeyEventArgs e)
		{
			switch (e.KeyCode) 
			{
				// Digit 2 toggles the header mode and reloads the file, after the save prompt;
				// digit 3 copies the current cell reference.
				case Keys.D2 :
					e.Handled=true;
					SaveFileDialog();
					Config.Headers = !Config.Headers;
					DisplayCsv();
					CheckMenus();
					break;
				case Keys.D3 :
					e.Handled=true;
					Copy();
					break;
				case Keys.Enter :
					e.Handled=true;
					EditCell();
					break;
				default :
					e.Handled=false;
					// Any other key, arrows included, falls through to the grid, and the edit line
					// is refreshed.
					SelectionChanged();
					break;
			}
		}

		// The desktop grid takes Enter for itself before KeyPreview sees it, so it is passed on here.
		protected override bool ProcessCmdKey(ref Message msg, Keys keyData)
		{
			// Routed through the same handler as the KeyDown paths, and returning true stops the
			// grid from moving on Enter.
			if(keyData == Keys.Enter && MyDg.ContainsFocus) { MyDg_KeyDown(MyDg, new KeyEventArgs(keyData)); return true; }
			return base.ProcessCmdKey(ref msg, keyData);
		}

		private void EditBox_LostFocus(object sender, EventArgs e)
		{
			// Copy is offered while the grid is in use and Paste while EditBox is in use, which
			// matches where each command acts.
			this.menuCopy.Enabled=true;
			this.menuPaste.Enabled=false;
		}

		private void EditBox_GotFocus(object sender, EventArgs e)
		{
			this.menuCopy.Enabled=false;
			this.menuPaste.Enabled=true;
			Tools.SetInputMode(Tools.InputModes.IM_NUMBERS);
		}

		private void MyTimer_Tick(object sender, EventArgs e)
		{
			this.CopiedText.Visible=false;
			this.MyTimer.Enabled = false;
		}

		/// <summary>
		/// Chooses the layout from the primary screen's shape, not from the form's size: wider than
		/// tall gives Landscape, anything else Portrait.
		/// </summary>
		private void MainForm_Resize(object sender, EventArgs e)
		{
			Size windowSize = Screen.PrimaryScreen.Bounds.Size;
			if(windowSize.Width > windowSize.Height) Landscape();
			else Portrait();
		}

		private void menuRecent1_Click(object sender, EventArgs e)
		{
			// A stored recent path is opened like any other; initializeRecentMenus then moves it
			// to the top if it loaded.
			myFile.Path=Config.Recent1;
			this.DisplayCsv();
			initializeRecentMenus();
		}
		private void menuRecent2_Click(object sender, EventArgs e)
		{
			myFile.Path=Config.Recent2;
			this.DisplayCsv();
			initializeRecentMenus();
		}
		private void menuRecent3_Click(object sender, EventArgs e)
		{
			myFile.Path=Config.Recent3;
			this.DisplayCsv();
			initializeRecentMenus();
		}
	}
}
