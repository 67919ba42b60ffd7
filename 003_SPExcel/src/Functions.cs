/*
 * Builds a modal picker dialog that lets the user choose one spreadsheet function and gives back
 * its syntax template. The constructor creates the menu, then the labels and tree, then fills the
 * tree. Each tree node carries a CustomFunctions value in its Tag, with FOO marking the category
 * nodes. Selecting a leaf enables Insert, shows the template and help text, and stores the
 * template in _functionCode. Selecting a category disables Insert and clears the help. Insert,
 * Enter on a leaf, or Cancel set DialogResult, after which the caller reads FunctionCode.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace SPExcel
{
	/// <summary>
	/// Boîte de dialogue permettant de choisir une fonction à insérer
	/// </summary>
	public class Functions : System.Windows.Forms.Form
	{
		#region Enumerations privées
		/// <summary>
		/// Each value names one tree leaf, and FOO is the tag given to the root and category nodes;
		/// every handler treats FOO as nothing to insert. The names are only compared and never
		/// turned into text, so the inserted syntax comes from the switch in treeView1_AfterSelect.
		/// </summary>
		private enum CustomFunctions
		{
			/// <summary>
			/// Shared by all four non-leaf nodes: root, date and time, maths and trigonometry.
			/// </summary>
			FOO,
			TODAY,
			NOW,
			SUM,
			AVG,
			NB,
			SIN,
			COS,
			TAN,
			ASIN,
			ACOS,
			ATAN,
			SQRT,
			MAX,
			MIN,
			FLOOR,
			CEILING,
			LOG,
			LOG10,
			LN,
			ROUND,
			ABS,
			NEG,
			POS,
		}
		#endregion Enumerations privées


		#region Variables privées

		/// <summary>
		/// Holds the template of the last leaf selected. It starts empty and is not cleared when a
		/// category is selected afterwards, so after Cancel it may still hold an earlier template.
		/// </summary>
		private string _functionCode = "";

		private System.Windows.Forms.Label lblTitle;
		private System.Windows.Forms.Label lblHelp;
		private System.Windows.Forms.MainMenu mainMenu;
		private System.Windows.Forms.MenuItem menuCancel;
		private System.Windows.Forms.MenuItem menuInsert;
		/// <summary>
		/// Filled by InitializeTreeView, which relies on the instance created in InitializeObjects.
		/// </summary>
		private System.Windows.Forms.TreeView treeView1;
		#endregion Variables privées


		#region Contructeurs et destructeurs
		/// <summary>
		/// Crée une nouvelle instance de Functions
		/// </summary>
		public Functions()
		{
			// The order matters: InitializeTreeView adds nodes to treeView1, which only exists
			// once InitializeObjects has run.
			initializeMenus();
			InitializeObjects();
			InitializeTreeView();
		}


		/// <summary>
		/// Permet de nettoyer et fermer toutes les ressources utilisées par l'instance.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			base.Dispose( disposing );
		}
		#endregion Contructeurs et destructeurs


		#region Propriétés publiques

		/// <summary>
		/// Obtend la chaîne de la fonction sélectionnée
		/// </summary>
		public string FunctionCode
		{
			// Read it after the dialog returns OK. OK is reachable only while a leaf is selected,
			// so the value then matches that leaf.
			get {return _functionCode;}
		}
		#endregion Propriétés publiques


		#region Initialisations
		/// <summary>
		/// Instancie les menus
		/// </summary>
		private void initializeMenus()
		{
			mainMenu = new MainMenu();
			menuCancel = new MenuItem();
			menuInsert = new MenuItem();

			mainMenu.MenuItems.Add(menuCancel);
			mainMenu.MenuItems.Add(menuInsert);
			// Menu captions are looked up by key through Tools.GetText.
			menuCancel.Text = Tools.GetText("Functions.mnuCancel");
			menuCancel.Click += new EventHandler(this.menuCancel_Click);
			menuInsert.Text = Tools.GetText("Functions.menuInsert");
			// Insert stays disabled until treeView1_AfterSelect sees a leaf, so OK cannot be given
			// from the menu before a template is chosen.
			menuInsert.Enabled = false;
			menuInsert.Click += new EventHandler(this.menuInsert_Click);

			this.Menu = mainMenu;
		}


		/// <summary>
		/// Instancie les objets
		/// </summary>
		private void InitializeObjects()
		{
			lblTitle = new Label();
			lblHelp = new Label();

			lblTitle.Parent = this;
			lblTitle.Font = new Font("Nina", 9, FontStyle.Regular);
			lblTitle.Text = Tools.GetText("Functions.lblTitle");
			// The title, tree and help label are stacked in one 176-pixel-wide column, at 0 to 16,
			// 16 to 120 and 128 to 184 vertically.
			lblTitle.Bounds = new Rectangle(0, 0, 176, 16);
			lblHelp.Parent = this;
			lblHelp.Font = new Font("Nina", 9, FontStyle.Regular);
			lblHelp.Bounds = new Rectangle(0, 128, 176, 56);

			treeView1 = new System.Windows.Forms.TreeView();

			treeView1.Parent = this;
			// -1 leaves the nodes without images, as no image list is set.
			treeView1.ImageIndex = -1;
			treeView1.Bounds = new Rectangle(0, 16, 176, 104);
			treeView1.SelectedImageIndex = -1;
			// These two handlers drive the whole dialog: one tracks the selection, the other gives
			// OK from the keyboard.
			treeView1.AfterSelect += new TreeViewEventHandler(this.treeView1_AfterSelect);
			treeView1.KeyDown += new KeyEventHandler(this.treeView1_KeyDown);



			this.Font = new System.Drawing.Font("Nina", 9, FontStyle.Regular);
			this.Text = Tools.GetText("Functions.Text");
		}


		/// <summary>
		/// Instancie triview
		/// </summary>
		private void InitializeTreeView()
		{
			// Clearing first means a second call rebuilds the tree instead of adding another copy
			// of it.
			treeView1.Nodes.Clear();

			System.Windows.Forms.TreeNode treeNodeRoot = new TreeNode();
			System.Windows.Forms.TreeNode treeNodeDateTime = new TreeNode();
			System.Windows.Forms.TreeNode treeNodeToday = new TreeNode();
			System.Windows.Forms.TreeNode treeNodeNow = new TreeNode();
			System.Windows.Forms.TreeNode treeNodeMaths = new TreeNode();
			System.Windows.Forms.TreeNode treeNodeSum = new TreeNode();
			System.Windows.Forms.TreeNode treeNodeAvg = new TreeNode();
			System.Windows.Forms.TreeNode treeNodeNb = new TreeNode();
			System.Windows.Forms.TreeNode treeNodeSquare = new TreeNode();
			System.Windows.Forms.TreeNode treeNodeMax = new TreeNode();
			System.Windows.Forms.TreeNode treeNodeMin = new TreeNode();
			System.Windows.Forms.TreeNode treeNodeFloor = new TreeNode();
			System.Windows.Forms.TreeNode treeNodeCeiling = new TreeNode();
			System.Windows.Forms.TreeNode treeNodeLog = new TreeNode();
			System.Windows.Forms.TreeNode treeNodeLog10 = new TreeNode();
			System.Windows.Forms.TreeNode treeNodeLn = new TreeNode();
			System.Windows.Forms.TreeNode treeNodeRound = new TreeNode();
			System.Windows.Forms.TreeNode treeNodeAbs = new TreeNode();
			System.Windows.Forms.TreeNode treeNodeNeg = new TreeNode();
			System.Windows.Forms.TreeNode treeNodePos = new TreeNode();
			System.Windows.Forms.TreeNode treeNodeTrig = new TreeNode();
			System.Windows.Forms.TreeNode treeNodeSin = new TreeNode();
			System.Windows.Forms.TreeNode treeNodeCos = new TreeNode();
			System.Windows.Forms.TreeNode treeNodeTan = new TreeNode();
			System.Windows.Forms.TreeNode treeNodeAsin = new TreeNode();
			System.Windows.Forms.TreeNode treeNodeAcos = new TreeNode();
			System.Windows.Forms.TreeNode treeNodeAtan = new TreeNode();

		
			// The root caption is localized through Tools.GetText, while the other captions are
			// fixed French strings.
			treeNodeRoot.Text = Tools.GetText("Functions.Text");
			treeNodeDateTime.Text = "Date & Heure";
			treeNodeToday.Text = "Aujourd'hui";
			treeNodeNow.Text = "Maintenant";
			treeNodeMaths.Text = "Mathématique";
			treeNodeSum.Text = "Somme";
			treeNodeAvg.Text = "Moyenne";
			treeNodeNb.Text = "Nombre";
			treeNodeSquare.Text = "Racine carrée";
			treeNodeMax.Text = "Maximum";
			treeNodeMin.Text = "Minimum";
			treeNodeFloor.Text = "Plancher";
			treeNodeCeiling.Text = "Plafond";
			treeNodeLog.Text = "Logarithme";
			treeNodeLog10.Text = "Logarithme 10";
			treeNodeLn.Text = "Logarithme népérien";
			treeNodeRound.Text = "Arrondi";
			treeNodeAbs.Text = "Valeur absolue";
			treeNodeNeg.Text = "Négatif";
			treeNodePos.Text = "Positif";
			treeNodeTrig.Text = "Trigonométrie";
			treeNodeSin.Text = "Sinus";
			treeNodeCos.Text = "Cosinus";
			treeNodeTan.Text = "Tangente";
			treeNodeAsin.Text = "Arc sinus";
			treeNodeAcos.Text = "Arc cosinus";
			treeNodeAtan.Text = "Arc tangente";

			// Every node needs a CustomFunctions Tag. The handlers unbox Tag directly, so a node
			// without one would make that cast throw.
			treeNodeRoot.Tag = Functions.CustomFunctions.FOO;
			treeNodeDateTime.Tag = Functions.CustomFunctions.FOO;
			treeNodeToday.Tag = Functions.CustomFunctions.TODAY;
			treeNodeNow.Tag = Functions.CustomFunctions.NOW;
			treeNodeMaths.Tag = Functions.CustomFunctions.FOO;
			treeNodeSum.Tag = Functions.CustomFunctions.SUM;
			treeNodeAvg.Tag = Functions.CustomFunctions.AVG;
			treeNodeNb.Tag = Functions.CustomFunctions.NB;
			treeNodeSquare.Tag = Functions.CustomFunctions.SQRT;
			treeNodeMax.Tag = Functions.CustomFunctions.MAX;
			treeNodeMin.Tag = Functions.CustomFunctions.MIN;
			treeNodeFloor.Tag = Functions.CustomFunctions.FLOOR;
			treeNodeCeiling.Tag = Functions.CustomFunctions.CEILING;
			treeNodeLog.Tag = Functions.CustomFunctions.LOG;
			treeNodeLog10.Tag = Functions.CustomFunctions.LOG10;
			treeNodeLn.Tag = Functions.CustomFunctions.LN;
			treeNodeRound.Tag = Functions.CustomFunctions.ROUND;
			treeNodeAbs.Tag = Functions.CustomFunctions.ABS;
			treeNodeNeg.Tag = Functions.CustomFunctions.NEG;
			treeNodePos.Tag = Functions.CustomFunctions.POS;
			treeNodeTrig.Tag = Functions.CustomFunctions.FOO;
			treeNodeSin.Tag = Functions.CustomFunctions.SIN;
			treeNodeCos.Tag = Functions.CustomFunctions.COS;
			treeNodeTan.Tag = Functions.CustomFunctions.TAN;
			treeNodeAsin.Tag = Functions.CustomFunctions.ASIN;
			treeNodeAcos.Tag = Functions.CustomFunctions.ACOS;
			treeNodeAtan.Tag = Functions.CustomFunctions.ATAN;
		
			// The order of these Add calls, not of the declarations above, sets the display order;
			// Minimum shows before Maximum here.
			treeView1.Nodes.Add(treeNodeRoot);
				treeNodeRoot.Nodes.Add(treeNodeDateTime);
					treeNodeDateTime.Nodes.Add(treeNodeToday);
					treeNodeDateTime.Nodes.Add(treeNodeNow);
				treeNodeRoot.Nodes.Add(treeNodeMaths);
					treeNodeMaths.Nodes.Add(treeNodeSum);
					treeNodeMaths.Nodes.Add(treeNodeAvg);
					treeNodeMaths.Nodes.Add(treeNodeNb);
					treeNodeMaths.Nodes.Add(treeNodeMin);
					treeNodeMaths.Nodes.Add(treeNodeMax);
					treeNodeMaths.Nodes.Add(treeNodeSquare);
					treeNodeMaths.Nodes.Add(treeNodeFloor);
					treeNodeMaths.Nodes.Add(treeNodeCeiling);
					treeNodeMaths.Nodes.Add(treeNodeLog);
					treeNodeMaths.Nodes.Add(treeNodeLog10);
					treeNodeMaths.Nodes.Add(treeNodeLn);
					treeNodeMaths.Nodes.Add(treeNodeRound);
					treeNodeMaths.Nodes.Add(treeNodeAbs);
					treeNodeMaths.Nodes.Add(treeNodeNeg);
					treeNodeMaths.Nodes.Add(treeNodePos);
				treeNodeRoot.Nodes.Add(treeNodeTrig);
					treeNodeTrig.Nodes.Add(treeNodeSin);
					treeNodeTrig.Nodes.Add(treeNodeCos);
					treeNodeTrig.Nodes.Add(treeNodeTan);
					treeNodeTrig.Nodes.Add(treeNodeAsin);
					treeNodeTrig.Nodes.Add(treeNodeAcos);
					treeNodeTrig.Nodes.Add(treeNodeAtan);

			// Expanding the root shows the three categories when the dialog opens; the categories
			// themselves stay collapsed.
			treeView1.Nodes[0].Expand();
		}
		#endregion Initialisations


		#region Gestionnaires d'evenements
		/// <summary>
		/// Cancelle le dialogue
		/// </summary>
		private void menuCancel_Click(object sender, EventArgs e)
		{
			// When the form is shown with ShowDialog, setting DialogResult closes it and becomes
			// the value ShowDialog returns.
			this.DialogResult = DialogResult.Cancel;
		}


		/// <summary>
		/// Envois le résultat du dialogue
		/// </summary>
		private void menuInsert_Click(object sender, EventArgs e)
		{
			// Reachable only while Insert is enabled, that is while a leaf is selected.
			this.DialogResult = DialogResult.OK;
		}


		/// <summary>
		/// Mise à jour lorsqu'une fonction est séléctionnée
		/// </summary>
		private void treeView1_AfterSelect(object sender, System.Windows.Forms.TreeViewEventArgs e)
		{
			CustomFunctions CurrFunction;

			// Tag holds the boxed enum value set in InitializeTreeView.
			CurrFunction = (CustomFunctions) treeView1.SelectedNode.Tag;
		
			// Si ce n'est pas un parent
			if(CurrFunction != Functions.CustomFunctions.FOO)
			{
				menuInsert.Enabled = true;
				// The label is reset here so that each case's += appends to this prefix and not to
				// the previous function's help. For example, choosing SUM gives "Syntaxe :
				// =SUM([x:y],[m:n])", then a new line and the help text.
				lblHelp.Text = "Syntaxe : ";
			}
			else
			{
				menuInsert.Enabled = false;
				lblHelp.Text = "";
				// Returning early leaves _functionCode at its previous value; Insert is disabled,
				// so that value cannot be submitted.
				return;
			}
		
			switch (CurrFunction)
			{
				case Functions.CustomFunctions.TODAY:
				{
					_functionCode = "=TODAY()";
					lblHelp.Text += _functionCode + "\n" + Tools.GetText("tnToday.Help");
					break;
				}
				case Functions.CustomFunctions.NOW:
				{
					_functionCode = "=NOW()";
					lblHelp.Text += _functionCode + "\n" + Tools.GetText("tnNow.Help");
					break;
				}
				case Functions.CustomFunctions.SUM:
				{
					// The range functions use the bracketed pair form that FunctionParsing's SUM,
					// AVG, NB, MAX and MIN parsers strip down to four numbers, the two corners of
					// a cell range.
					_functionCode = "=SUM([x:y],[m:n])";
					lblHelp.Text += _functionCode + "\n" + Tools.GetText("tnSum.Help");
					break;
				}
				case Functions.CustomFunctions.AVG:
				{
					_functionCode = "=AVG([x:y],[m:n])";
					lblHelp.Text += _functionCode + "\n" + Tools.GetText("tnAvg.Help");
					break;
				}
				case Functions.CustomFunctions.NB:
				{
					_functionCode = "=NB([x:y],[m:n])";
					lblHelp.Text += _functionCode + "\n" + Tools.GetText("tnNb.Help");
					break;
				}
				case Functions.CustomFunctions.SIN:
				{
					_functionCode = "=SIN(x)";
					lblHelp.Text += _functionCode + "\n" + Tools.GetText("tnSin.Help");
					break;
				}
				case Functions.CustomFunctions.COS:
				{
					_functionCode = "=COS(x)";
					lblHelp.Text += _functionCode + "\n" + Tools.GetText("tnCos.Help");
					break;
				}
				case Functions.CustomFunctions.TAN:
				{
					_functionCode = "=TAN(x)";
					lblHelp.Text += _functionCode + "\n" + Tools.GetText("tnTan.Help");
					break;
				}
				case Functions.CustomFunctions.ASIN:
				{
					// The inserted name is ARCSIN, not the enum name ASIN; only this string
					// reaches the formula.
					_functionCode = "=ARCSIN(x)";
					lblHelp.Text += _functionCode + "\n" + Tools.GetText("tnAsin.Help");
					break;
				}
				case Functions.CustomFunctions.ACOS:
				{
					_functionCode = "=ARCCOS(x)";
					lblHelp.Text += _functionCode + "\n" + Tools.GetText("tnAcos.Help");
					break;
				}
				case Functions.CustomFunctions.ATAN:
				{
					_functionCode = "=ARCTAN(x)";
					lblHelp.Text += _functionCode + "\n" + Tools.GetText("tnAtan.Help");
					break;
				}
				case Functions.CustomFunctions.SQRT:
				{
					_functionCode = "=SQRT(x)";
					lblHelp.Text += _functionCode + "\n" + Tools.GetText("tnSqrt.Help");
					break;
				}
				case Functions.CustomFunctions.MAX:
				{
					_functionCode = "=MAX([x:y],[m:n])";
					lblHelp.Text += _functionCode + "\n" + Tools.GetText("tnMax.Help");
					break;
				}
				case Functions.CustomFunctions.MIN:
				{
					_functionCode = "=MIN([x:y],[m:n])";
					lblHelp.Text += _functionCode + "\n" + Tools.GetText("tnMin.Help");
					break;
				}
				case Functions.CustomFunctions.FLOOR:
				{
					_functionCode = "=FLOOR(x)";
					lblHelp.Text += _functionCode + "\n" + Tools.GetText("tnFloor.Help");
					break;
				}
				case Functions.CustomFunctions.CEILING:
				{
					_functionCode = "=CEILING(x)";
					lblHelp.Text += _functionCode + "\n" + Tools.GetText("tnCeiling.Help");
					break;
				}
				case Functions.CustomFunctions.LOG:
				{
					_functionCode = "=LOG(x)";
					lblHelp.Text += _functionCode + "\n" + Tools.GetText("tnLog.Help");
					break;
				}
				case Functions.CustomFunctions.LOG10:
				{
					_functionCode = "=LOG10(x)";
					lblHelp.Text += _functionCode + "\n" + Tools.GetText("tnLog10.Help");
					break;
				}
				case Functions.CustomFunctions.LN:
				{
					_functionCode = "=LN(x)";
					lblHelp.Text += _functionCode + "\n" + Tools.GetText("tnLn.Help");
					break;
				}
				case Functions.CustomFunctions.ROUND:
				{
					_functionCode = "=ROUND(x)";
					lblHelp.Text += _functionCode + "\n" + Tools.GetText("tnRound.Help");
					break;
				}
				case Functions.CustomFunctions.ABS:
				{
					_functionCode = "=ABS(x)";
					lblHelp.Text += _functionCode + "\n" + Tools.GetText("tnAbs.Help");
					break;
				}
				case Functions.CustomFunctions.NEG:
				{
					_functionCode = "=NEG(x)";
					lblHelp.Text += _functionCode + "\n" + Tools.GetText("tnNeg.Help");
					break;
				}
				case Functions.CustomFunctions.POS:
				{
					_functionCode = "=POS(x)";
					lblHelp.Text += _functionCode + "\n" + Tools.GetText("tnPos.Help");
					break;
				}
			}
		}


		/// <summary>
		/// Détecte la touche "entrée" lorsqu'une fonction a été validée
		/// </summary>
		private void treeView1_KeyDown(object sender, System.Windows.Forms.KeyEventArgs e)
		{
			CustomFunctions CurrFunction;
			CurrFunction = (CustomFunctions) treeView1.SelectedNode.Tag;
			// Enter on a category node is ignored, so the keyboard path to OK follows the same
			// rule as the disabled Insert menu.
			if (CurrFunction != Functions.CustomFunctions.FOO)
			{
				if (e.KeyCode == Keys.Enter)
				{
					// Marking the key handled stops the tree control from also acting on Enter.
					e.Handled = true;
					this.DialogResult = DialogResult.OK;
				}
			}
		}

		#endregion Gestionnaires d'evenements
	}
}
