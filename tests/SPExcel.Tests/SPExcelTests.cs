/*
 * Each test builds a MainForm the way Main does. It reaches the form's private fields and event
 * handlers by name through reflection. It then checks the "Formulas" table, which keeps the text
 * typed into cells, against the "Values" table, which holds what is shown. The constructor gives
 * every test a fresh temporary folder and a known configuration by deleting the .ini beside the
 * assembly and resetting Config, and Dispose removes the folder, so no file or setting carries
 * over. Handlers that open modal dialogs run inside Drive, which hands each dialog to a step. The
 * last three tests use the CSV adapter, Evaluator and FunctionParsing directly.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;
using Xunit;

namespace SPExcel.Tests
{
	// Jobs of the spreadsheet, run through MainForm as Main starts it (new MainForm(args)); modal dialogs
	// are driven by a timer on the same thread. Needs MONO_IOMAP=all (the program's device-style paths).
	public class SPExcelTests : IDisposable
	{
		/// <summary>
		/// Instance members only, public or not, so Get and Call reach the form's private controls
		/// and handlers; static members are not found with these flags.
		/// </summary>
		static readonly BindingFlags Any = BindingFlags.Instance | BindingFlags.NonPublic | BindingFlags.Public;
		/// <summary>
		/// One folder per test object; Guid format "N" gives 32 hex digits with no hyphens, so
		/// folder names do not clash between tests.
		/// </summary>
		readonly string dir = Path.Combine(Path.GetTempPath(), "spx-" + Guid.NewGuid().ToString("N"));

		public SPExcelTests()
		{
			Directory.CreateDirectory(dir);
			// Without this, an .ini written by Config.Save in an earlier test would be read when
			// the next MainForm is built, as SavedSettingsAreOnTheMenusWhenTheFormIsBuilt shows
			// the constructor does.
			File.Delete(Path.ChangeExtension(typeof(MainForm).Assembly.Location, ".ini"));
			// French and no headers are the baseline: the French error text and the row counts of
			// the CSV files asserted below depend on them.
			Config.Headers = false; Config.CurrentLanguage = "fr";
			Config.Recent1 = Config.Recent2 = Config.Recent3 = "";
			// Kept in backslash form ending with a separator, the path style the program uses; the
			// browser starts here, so PickInBrowser can pick files straight from dir.
			Config.InitDir = dir.Replace('/', '\\') + "\\";
		}

		public void Dispose() { Directory.Delete(dir, true); }

		/// <summary>
		/// A missing field makes GetField return null, so this throws NullReferenceException; a
		/// wrong T throws InvalidCastException.
		/// </summary>
		static T Get<T>(object o, string name) { return (T)o.GetType().GetField(name, Any).GetValue(o); }
		/// <summary>
		/// Exceptions raised inside the invoked method arrive wrapped in TargetInvocationException;
		/// an overloaded name makes GetMethod throw AmbiguousMatchException.
		/// </summary>
		static object Call(object o, string name, params object[] args) { return o.GetType().GetMethod(name, Any).Invoke(o, args); }
		/// <summary>
		/// Invokes an event handler directly, with a null sender and EventArgs.Empty, instead of
		/// raising the control's event.
		/// </summary>
		static void Click(object o, string handler) { Call(o, handler, null, EventArgs.Empty); }
		static DataTable Table(MainForm f, string name) { return Get<DataSet>(f, "ds").Tables[name]; }

		/// <summary>
		/// Writes the text exactly, so "\n" line endings go in unchanged; the returned full path is
		/// what the program later reports with backslashes.
		/// </summary>
		string Csv(string name, string text) { string p = Path.Combine(dir, name); File.WriteAllText(p, text); return p; }

		/// <summary>
		/// DoEvents handles the messages queued by Show, so load-time work has run before a test
		/// inspects the form.
		/// </summary>
		static MainForm Start(params string[] args) { MainForm f = new MainForm(args); f.Show(); Application.DoEvents(); return f; }

		// Runs act; each modal dialog it opens is handed in turn to the next step (which must close it).
		static void Drive(Action act, params Action<Form>[] steps)
		{
			// next indexes the step to hand out. ticks counts ticks spent on a dialog already
			// handed out, or on one with no step left. After 100 of them (about 10 s at 100 ms)
			// that dialog is cancelled, so act can return and the count check fails instead of
			// hanging.
			int next = 0, ticks = 0;
			List<Form> seen = new List<Form>();
			System.Windows.Forms.Timer t = new System.Windows.Forms.Timer();
			t.Interval = 100;
			t.Tick += delegate {
				// The last open form is taken as the topmost one.
				Form top = Application.OpenForms.Count > 0 ? Application.OpenForms[Application.OpenForms.Count - 1] : null;
				// The main form and hidden dialogs are skipped; only a shown modal form gets a
				// step.
				if(top == null || !top.Modal || !top.Visible) return;
				// ticks is never reset, so the 100-tick limit is shared by every wait in one Drive
				// call.
				if(seen.Contains(top) || next >= steps.Length) { if(++ticks > 100) top.DialogResult = DialogResult.Cancel; return; }
				seen.Add(top);
				Action<Form> step = steps[next++];
				// Queued with BeginInvoke so the Tick handler returns first and the timer keeps
				// firing while a step blocks; that is how the folder browser opened inside the New
				// dialog's step reaches the next step.
				top.BeginInvoke((MethodInvoker)delegate { step(top); });
			};
			t.Start();
			// The timer is disposed even when act throws, so it cannot fire into a later test.
			try { act(); } finally { t.Dispose(); }
			// Fails when fewer dialogs appeared than steps were given.
			Assert.Equal(steps.Length, next);
		}

		static void PressButton(Control c, string text)
		{
			foreach(Control k in c.Controls)
			{
				// Mnemonic ampersands are dropped, so "&Yes" matches "Yes"; the search goes depth
				// first through nested containers.
				if(k is Button && k.Text.Replace("&", "") == text) { ((Button)k).PerformClick(); return; }
				PressButton(k, text);
			}
		}

		static void PickInBrowser(Form fb, string name)
		{
			TreeView tv = Get<TreeView>(fb, "tvFolders");
			// Picks a child of the currently selected folder node by its text; null, or a name
			// with no match, leaves the folder already selected.
			if(name != null)
				foreach(TreeNode n in tv.SelectedNode.Nodes)
					if(n.Text == name) tv.SelectedNode = n;
			Click(fb, "mnuDone_Click");
		}

		static Control FocusedIn(Control c)
		{
			// Focused is true only for the control holding the focus, so the first hit in this
			// parent-before-children walk is that control; null when nothing in c has focus.
			if(c.Focused) return c;
			foreach(Control k in c.Controls) { Control r = FocusedIn(k); if(r != null) return r; }
			return null;
		}

		// Hands a key message (WM_KEYDOWN 0x100, WM_CHAR 0x102) to the focused control as Application's loop
		// does: PreProcessControlMessage, then the window procedure. SendKeys needs a window manager.
		static void Press(Form f, int msg, int key)
		{
			Control c = FocusedIn(f);
			// wParam carries the key code for WM_KEYDOWN and the character code for WM_CHAR; c is
			// null, and this throws, when nothing in f has focus.
			Message m = Message.Create(c.Handle, msg, (IntPtr)key, IntPtr.Zero);
			// When preprocessing consumes the message, as with dialog keys, the window procedure
			// is skipped, just as the message loop would skip it.
			if(c.PreProcessControlMessage(ref m) != PreProcessControlState.MessageProcessed)
				Call(c, "WndProc", m);
		}

		[Fact]
		public void SplashShowsWhenNoFileIsOpen()
		{
			using(MainForm f = Start())
			{
				Assert.NotNull(Get<PictureBox>(f, "BackPicture").Image);
				Assert.False(Get<Panel>(f, "EditPanel").Visible);
				Assert.False(Get<MenuItem>(f, "menuSave").Enabled);
			}
		}

		[Fact]
		public void CommandLineFileOpensWithFormulasComputed()
		{
			// References are [row:column] counted from 1: [1:1] is the "1" in the first cell, so
			// the third cell shows 1+2 = 3, and SQRT(16)*2 gives 8.
			string p = Csv("f.csv", "1;;=[1:1]+2\n=SQRT(16)*2;x;=1+\n");
			using(MainForm f = Start(p))
			{
				DataTable v = Table(f, "Values");
				Assert.Equal(new object[] { "1", "", "3" }, v.Rows[0].ItemArray);
				// A wrong formula keeps its text; the Formulas table keeps what was typed.
				Assert.Equal(new object[] { "8", "x", "1+" }, v.Rows[1].ItemArray);
				Assert.Equal("=1+", Table(f, "Formulas").Rows[1][2]);
				// The current cell starts at the first row and column.
				Assert.Equal("[1:1]", Get<Label>(f, "CurrentCell").Text);
			}
		}

		[Fact]
		public void OpenBrowsesToTheCsvAndRemembersItsFolder()
		{
			string p = Csv("b.csv", "7;8\n");
			using(MainForm f = Start())
			{
				// The browser starts in Config.InitDir, which is dir, so b.csv is among the first
				// entries it lists.
				Drive(() => Click(f, "menuOpen_Click"), fb => PickInBrowser(fb, "b.csv"));
				Assert.Equal("7", Table(f, "Values").Rows[0][0]);
				Assert.Equal(p.Replace('/', '\\'), Get<CustomFile>(f, "myFile").Path);
				// After opening, InitDir still names the folder the file came from.
				Assert.Equal(Config.InitDir, dir.Replace('/', '\\') + "\\");
			}
		}

		[Fact]
		public void RecentDocumentsAreKeptAcrossRuns()
		{
			Csv("r.csv", "5\n");
			using(MainForm f = Start())
			{
				Drive(() => Click(f, "menuOpen_Click"), fb => PickInBrowser(fb, "r.csv"));
				// Writes the recent list to the .ini, which the second form reads when it is
				// built.
				Config.Save();
			}
			// Cleared in memory so the menu can only be filled from the saved file.
			Config.Recent1 = "";
			using(MainForm f = Start())
			{
				MenuItem recent = Get<MenuItem>(f, "menuRecent1");
				Assert.True(recent.Enabled);
				Assert.Equal("r.csv", recent.Text);
				recent.PerformClick();
				Assert.Equal("5", Table(f, "Values").Rows[0][0]);
			}
		}

		[Fact]
		public void SavedSettingsAreOnTheMenusWhenTheFormIsBuilt()
		{
			// The settings are saved, then the in-memory values are set to their opposites; the
			// asserts pass only if the constructor reads the .ini.
			Config.CurrentLanguage = "en"; Config.Headers = true; Config.Recent1 = Csv("ss.csv", "1\n");
			Config.Save();
			Config.CurrentLanguage = "fr"; Config.Headers = false; Config.Recent1 = "";
			// Built without Show, so the menus must already be set by the constructor.
			using(MainForm f = new MainForm(new string[0]))
			{
				Assert.Equal("Exit", Get<MenuItem>(f, "menuLeft").Text);
				Assert.True(Get<MenuItem>(f, "menuRecent1").Enabled);
				Assert.True(Get<MenuItem>(f, "menuWithHeaders").Checked);
			}
		}

		[Fact]
		public void ARecentFileThatCannotBeReadLeavesNoSheetToEdit()
		{
			using(MainForm f = Start(Csv("ok.csv", "1\n")))
			{
				// Points at a file that was never written; opening it fails and shows a message
				// box with an OK button.
				Config.Recent1 = Path.Combine(dir, "deleted.csv");
				Drive(() => Click(f, "menuRecent1_Click"), box => PressButton(box, "OK"));
				// The sheet that was open before is closed as well, so Save and Edit stay off.
				Assert.False(Get<MenuItem>(f, "menuSave").Enabled);
				Assert.False(Get<MenuItem>(f, "menuEdit").Enabled);
			}
		}

		[Fact]
		public void CloseShowsTheSplashAndACancelledOpenAfterItIsHarmless()
		{
			using(MainForm f = Start(Csv("c.csv", "1\n")))
			{
				Click(f, "menuClose_Click");
				Assert.False(Get<Panel>(f, "EditPanel").Visible);
				Assert.False(Get<MenuItem>(f, "menuSave").Enabled);
				Drive(() => Click(f, "menuOpen_Click"), fb => Click(fb, "mnuCancel_Click"));
				Assert.False(Get<CustomFile>(f, "myFile").Loaded);
			}
		}

		[Fact]
		public void NewMakesAnEmptySheetInTheChosenFolder()
		{
			string sub = Path.Combine(dir, "sub");
			Directory.CreateDirectory(sub);
			File.WriteAllText(Path.Combine(sub, "old.csv"), "1;2\n");
			string error = null;
			using(MainForm f = Start())
			{
				Drive(() => Click(f, "menuNewFile_Click"),
					nf => {
						// A sheet of 2 rows by 3 columns named "Old", to be placed through the
						// folder browser in sub, where old.csv already exists.
						Get<ComboBox>(nf, "RowsTb").Text = "2";
						Get<ComboBox>(nf, "ColsTb").Text = "3";
						Get<TextBox>(nf, "FileNameBox").Text = "Old";
						// Opens the folder browser modally inside this step; Drive hands it to the
						// second step, which picks sub.
						Click(nf, "menuChangeFldr_Click");
						// The name of an existing sheet is refused, and another name can be given.
						Click(nf, "mnuDone_Click");
						error = Get<Label>(nf, "ErrorLabel").Text;
						Get<TextBox>(nf, "FileNameBox").Text = "Made";
						Click(nf, "mnuDone_Click");
					},
					fb => PickInBrowser(fb, "sub"));
				// The refused name leaves old.csv as it was.
				Assert.Equal("1;2\n", File.ReadAllText(Path.Combine(sub, "old.csv")));
				// The text is French because the constructor set the language to fr.
				Assert.Equal("Création du fichier impossible", error);
				// Two rows of three empty cells give ";;" per line; carriage returns are dropped
				// so either line ending passes.
				Assert.Equal(";;\n;;\n", File.ReadAllText(Path.Combine(sub, "made.csv")).Replace("\r", ""));
				Assert.Equal(2, Table(f, "Values").Rows.Count);
				Assert.Equal(3, Table(f, "Values").Columns.Count);
			}
		}

		[Fact]
		public void SaveRewritesTheFileWithTheTypedFormulas()
		{
			string p = Csv("s.csv", "1;2\n");
			using(MainForm f = Start(p))
			{
				// Typed for the current cell [1:1]; Enter stores it in the sheet.
				Get<TextBox>(f, "EditBox").Text = "=[1:2]*10";
				Call(f, "EditBox_KeyDown", null, new KeyEventArgs(Keys.Enter));
				Click(f, "menuSave_Click");
			}
			// The file gets the formula text, not its value 20, and each line ends with CRLF.
			Assert.Equal("=[1:2]*10;2\r\n", File.ReadAllText(p));
		}

		[Fact]
		public void FunctionsInsertsTheChosenTemplateIntoTheCell()
		{
			using(MainForm f = Start(Csv("fn.csv", "\n")))
			{
				Drive(() => Click(f, "menuFunctions_Click"), fd => {
					TreeView tv = Get<TreeView>(fd, "treeView1");
					// The node is chosen by its position in the function tree; its template, as
					// the assert shows, is =SQRT(x).
					tv.SelectedNode = tv.Nodes[0].Nodes[1].Nodes[5];
					Click(fd, "menuInsert_Click");
				});
				Assert.Equal("=SQRT(x)", Get<TextBox>(f, "EditBox").Text);
			}
		}

		[Fact]
		public void EnterInTheEditBoxSavesTheCellAndRecomputesTheOthers()
		{
			using(MainForm f = Start(Csv("e.csv", "1;=[1:1]*2\n")))
			{
				// ROUND(2.4)+3 gives 2+3 = 5, and the second cell, =[1:1]*2, is recomputed from it
				// to 10.
				Get<TextBox>(f, "EditBox").Text = "=ROUND(2.4)+3";
				Call(f, "EditBox_KeyDown", null, new KeyEventArgs(Keys.Enter));
				Assert.Equal(new object[] { "5", "10" }, Table(f, "Values").Rows[0].ItemArray);
				Assert.Equal("=ROUND(2.4)+3", Table(f, "Formulas").Rows[0][0]);
			}
		}

		[Fact]
		public void RowsAndColumnsAreAddedAndDeletedInBothTables()
		{
			using(MainForm f = Start(Csv("rc.csv", "a;b\nc;d\n")))
			{
				// Each handler must act on both tables alike; the loop below checks that Formulas
				// and Values end with the same shape and first cell.
				Click(f, "menuNewLine_Click");
				Click(f, "menuDelLine_Click");
				Click(f, "menuNewCol_Click");
				Click(f, "menuDelCol_Click");
				foreach(string t in new[] { "Formulas", "Values" })
				{
					Assert.Equal(2, Table(f, t).Rows.Count);
					Assert.Equal("d", Table(f, t).Rows[0][0]);
					Assert.Equal(2, Table(f, t).Columns.Count);
				}
			}
		}

		[Fact]
		public void DeletingTheLastRowAndColumnLeavesTheGridOnACellThatExists()
		{
			string p = Csv("dl.csv", "1;2;3\n4;5;6\n7;8;9\n");
			using(MainForm f = Start(p))
			{
				DataGrid g = Get<DataGrid>(f, "MyDg");
				// DataGridCell takes row, then column: this is the bottom-right cell of the 3×3
				// sheet.
				g.CurrentCell = new DataGridCell(2, 2);
				Click(f, "menuDelLine_Click");
				// With the third row gone, the current cell moves up to row 2 and keeps column 3.
				Assert.Equal("[2:3]", Get<Label>(f, "CurrentCell").Text);
				Click(f, "menuDelCol_Click");
				g.CurrentCell = new DataGridCell(1, 0);
				Click(f, "menuSave_Click");
			}
			Assert.Equal("1;2\r\n4;5\r\n", File.ReadAllText(p));
		}

		[Fact]
		public void RowsDeletedAfterASaveAreTheOnesShown()
		{
			string p = Csv("ds.csv", "1;a\n2;b\n3;c\n4;d\n");
			using(MainForm f = Start(p))
			{
				DataGrid g = Get<DataGrid>(f, "MyDg");
				g.CurrentCell = new DataGridCell(1, 0);
				Click(f, "menuSave_Click");
				// Both deletes hit row 2: after "2;b" goes, "3;c" moves into its place and is
				// deleted next.
				Click(f, "menuDelLine_Click");
				Click(f, "menuDelLine_Click");
				g.CurrentCell = new DataGridCell(0, 1);
				Click(f, "menuSave_Click");
			}
			// Only the two rows deleted after the first save are missing from the file.
			Assert.Equal("1;a\r\n4;d\r\n", File.ReadAllText(p));
		}

		[Fact]
		public void HeadersOnTakesTheFirstLineAsColumnNames()
		{
			using(MainForm f = Start(Csv("h.csv", "Name;Qty\npen;2\n")))
			{
				// With headers on, "Name;Qty" becomes the column names and leaves one data row;
				// switching off brings it back as a row.
				Click(f, "menuWithHeaders_Click");
				Assert.Equal("Qty", Table(f, "Values").Columns[1].ColumnName);
				Assert.Single(Table(f, "Values").Rows);
				Assert.True(Get<MenuItem>(f, "menuWithHeaders").Checked);
				Click(f, "menuWithoutHeaders_Click");
				Assert.Equal(2, Table(f, "Values").Rows.Count);
			}
		}

		[Fact]
		public void EnglishAndFrenchSwapTheTexts()
		{
			using(MainForm f = Start())
			{
				Click(f, "menuEnglish_Click");
				Assert.Equal("Exit", Get<MenuItem>(f, "menuLeft").Text);
				Assert.Equal("Recent files", Get<MenuItem>(f, "menuRecent").Text);
				Click(f, "menuFrench_Click");
				Assert.Equal("Quitter", Get<MenuItem>(f, "menuLeft").Text);
			}
		}

		[Fact]
		public void GridMovesFollowInTheLabelAndEditBox()
		{
			using(MainForm f = Start(Csv("g.csv", "1;2\n3;=[1:1]\n")))
			{
				// Row 1, column 1 counted from zero is shown as [2:2]; the edit box gets the
				// cell's formula, not its value 1.
				Get<DataGrid>(f, "MyDg").CurrentCell = new DataGridCell(1, 1);
				Assert.Equal("[2:2]", Get<Label>(f, "CurrentCell").Text);
				Assert.Equal("=[1:1]", Get<TextBox>(f, "EditBox").Text);
			}
		}

		[Fact]
		public void EnterOnACellOpensItForEditing()
		{
			string p = Csv("en.csv", "1;4\n=[1:1]*10;5\n");
			using(MainForm f = Start(p))
			{
				Get<DataGrid>(f, "MyDg").Focus();
				Press(f, 0x100, (int)Keys.Enter);
				// The character goes into the opened editor, which keeps the cell's "1", so the
				// cell becomes "17".
				Press(f, 0x102, '7');
				Press(f, 0x100, (int)Keys.Enter);
				Click(f, "menuSave_Click");
			}
			// Only the first cell changed; the second row is saved as its formula, not as 170.
			Assert.Equal("17;4\r\n=[1:1]*10;5\r\n", File.ReadAllText(p));
		}

		[Fact]
		public void CopyThenPasteInsertsTheCellReference()
		{
			using(MainForm f = Start(Csv("cp.csv", "1;2\n3;4\n")))
			{
				// Copy takes the cell at row 2, column 1; Paste into the emptied edit box adds a
				// reference to it, not its value 3.
				Get<DataGrid>(f, "MyDg").CurrentCell = new DataGridCell(1, 0);
				Click(f, "menuCopy_Click");
				Get<TextBox>(f, "EditBox").Text = "";
				Click(f, "menuPaste_Click");
				Assert.Equal("=[2:1]", Get<TextBox>(f, "EditBox").Text);
			}
		}

		[Fact]
		public void QuitAsksToSaveThenSavesFileAndSettings()
		{
			string p = Csv("q.csv", "1\n");
			Exception error = null;
			// Application.Run gets a thread of its own; the form is created on it, and any
			// exception is carried back in error.
			Thread th = new Thread(() => {
				try
				{
					MainForm f = Start(p);
					Get<TextBox>(f, "EditBox").Text = "=2+2";
					Call(f, "EditBox_KeyDown", null, new KeyEventArgs(Keys.Enter));
					// BeginInvoke queues the quit handler so it runs once Application.Run has
					// started the loop; the save prompt is answered Yes, the form closes and Run
					// returns.
					Drive(() => { f.BeginInvoke((MethodInvoker)delegate { Click(f, "menuLeft_Click"); }); Application.Run(f); },
						box => PressButton(box, "Yes"));
				}
				catch(Exception e) { error = e; }
			});
			th.Start();
			// A 30-second bound turns a hung dialog into a failure instead of a stalled run.
			Assert.True(th.Join(30000));
			Assert.Null(error);
			Assert.Equal("=2+2\r\n", File.ReadAllText(p));
			// Quitting also writes the settings file, with the language the constructor set to fr.
			Assert.Contains("defaultlanguage=fr", File.ReadAllText(Path.ChangeExtension(typeof(MainForm).Assembly.Location, ".ini")));
		}

		// Rules the jobs rest on.

		[Fact]
		public void CsvRoundTripPadsShortLinesAndRewritesTheWholeFile()
		{
			string p = Csv("rt.csv", "A;;A\n1\n2;3;4\n");
			// With true the first line gives the column names: the empty second name becomes
			// Column2 and the repeated A becomes Column3.
			CSVDataAdapter da = new CSVDataAdapter(p, true);
			DataSet ds = new DataSet();
			da.Fill(ds, "Formulas");
			DataTable t = ds.Tables["Formulas"];
			Assert.Equal(new[] { "A", "Column2", "Column3" }, new[] { t.Columns[0].ColumnName, t.Columns[1].ColumnName, t.Columns[2].ColumnName });
			// The short line "1" is padded with empty strings to three cells.
			Assert.Equal(new object[] { "1", "", "" }, t.Rows[0].ItemArray);
			// Fill leaves the rows in the Added state.
			Assert.Equal(DataRowState.Added, t.Rows[0].RowState);
			t.Rows[0][1] = "x";
			t.AcceptChanges();
			// Update rewrites the whole file even after AcceptChanges, header line first, with
			// CRLF endings.
			da.Update(ds, "Formulas");
			Assert.Equal("A;Column2;Column3\r\n1;x;\r\n2;3;4\r\n", File.ReadAllText(p));
			// A file that does not exist makes the constructor throw.
			Assert.ThrowsAny<Exception>(() => new CSVDataAdapter(Path.Combine(dir, "missing.csv"), false));
		}

		[Fact]
		public void EvaluatorKeepsPrecedenceAndKnowsTheFunctions()
		{
			Evaluator e = new Evaluator();
			// 3*(4-1)/2 = 4.5 is worked out before the addition, giving 6.5; results come back as
			// strings.
			Assert.Equal("6.5", e.evaluate("2+3*(4-1)/2"));
			Assert.Equal("-1", e.evaluate("-(2-1)"));
			// Function names match in any case: 0 + 1 - 0 - 1 + 0 + 0 + 0 = 0.
			Assert.Equal("0", e.evaluate("sin(0)+Cos(0)-TAN(0)-1+arcsin(0)+ARCCOS(1)+arctan(0)"));
			// 4 + 1 + 2 - ROUND(2.5) + 0.5 equals 4.5 only if ROUND(2.5) is 3, not 2 as banker's
			// rounding would give.
			Assert.Equal("4.5", e.evaluate("SQRT(16)+FLOOR(1.7)+CEILING(1.2)-ROUND(2.5)+ABS(-0.5)"));
			Assert.Equal("4", e.evaluate("LOG(100)+LOG10(10)+LN(1)+POS(-3)+NEG(2)"));
			// A dangling operator and an unknown function both throw FormatException; division by
			// zero throws an ArithmeticException.
			Assert.Throws<FormatException>(() => e.evaluate("1+"));
			Assert.Throws<FormatException>(() => e.evaluate("FOO(1)"));
			Assert.ThrowsAny<ArithmeticException>(() => e.evaluate("1/0"));
		}

		[Fact]
		public void RangeFunctionsSkipEmptyCells()
		{
			// Ranges are given by two corner cells. In row 3, the empty row 2 sums to 0, (1+3)*2 =
			// 8, and NB counts the 2 filled cells. In row 4, the AVG of 1 and 3 is 2 and an
			// all-empty range averages to 0. MIN over [1:2]..[1:3] is 3, and MAX over empty cells
			// is 0.
			using(MainForm f = Start(Csv("rg.csv", "1;;3\n;;\n=SUM([2:1],[2:3]);=SUM([1:1],[1:3])*2;=NB([1:1],[2:3])\n=AVG([1:1],[2:3]);=AVG([2:1],[2:3]);=MIN([1:2],[1:3])+MAX([2:1],[2:3])\n")))
			{
				Assert.Equal(new object[] { "0", "8", "2" }, Table(f, "Values").Rows[2].ItemArray);
				Assert.Equal(new object[] { "2", "0", "3" }, Table(f, "Values").Rows[3].ItemArray);
				// One parser used for a NOW() formula and then for a reference.
				FunctionParsing p = new FunctionParsing(Get<DataGrid>(f, "MyDg"), "NOW()");
				p.ParseAllFunctions();
				// [1:3] is replaced by that cell's value 3, and WithDates is false after this
				// second input, whatever the NOW() formula left in it.
				p.InputString = "[1:3]+1";
				p.ParseAllFunctions();
				Assert.Equal("3+1", p.OutputString);
				Assert.False(p.WithDates);
			}
		}
	}
}
