using System;
using System.Text;
using System.Text.RegularExpressions;
using System.Windows.Forms;

namespace SPExcel
{
	/// <summary>
	/// Contient tous les algorithmes nécessaires pour évaluer les fonctions d'une chaîne de caractères
	/// </summary>
	public class FunctionParsing
	{
		private System.Windows.Forms.DataGrid _theDg =  new DataGrid();
		private string _input = "";
		private string _output = "";
		private bool _withDates = false;
		private bool _withTimes = false;

		/// <summary>
		/// Crée une nouvelle instance FunctionParsing
		/// </summary>
		public FunctionParsing()
		{
		}

		/// <summary>
		/// Crée une nouvelle instance FunctionParsing à partir d'une référence à une datagrid et d'une chaîne de fonction
		/// </summary>
		/// <param name="theDg">Une référence à une DataGrid</param>
		/// <param name="input">Une chaîne de fonction</param>
		public FunctionParsing(DataGrid theDg, string input)
		{
			_theDg = theDg;
			_input = input;
		}

		/// <summary>
		/// Obtend ou défini la chaîne de fonction
		/// </summary>
		public string InputString
		{
			get {return _input;}
			set {_input = value;}
		}

		/// <summary>
		/// Obtend la chaîne de sortie (c'est-à-dire la chaîne de fonction évalué)
		/// </summary>
		public string OutputString
		{
			get {return _output;}
		}

		/// <summary>
		/// Obtend ou défini une référence à une datagrid contenant les données à obtenir
		/// </summary>
		public DataGrid LinkedDataGrid
		{
			get {return _theDg;}
			set {_theDg = value;}
		}

		/// <summary>
		/// Si les fonctions NOW() ou TODAY() ont été utilisés, renvoi true sinon renvoi false
		/// </summary>
		public bool WithDates
		{
			get {return _withDates;}
		}

		/// <summary>
		/// Execute tous les algorithmes d'analyse
		/// </summary>
		public void ParseAllFunctions()
		{
			// Order matters: TODAY and NOW run first on the raw input, the range functions follow,
			// and ParseCells runs last because ParseSum leaves "[j:k]" references that only
			// ParseCells turns into values. The flags start cleared, as each run is a new formula.
			_withDates = _withTimes = false;
			_output = ParseToday(_input);
			_output = ParseNow(_output);
			_output = ParseSum(_theDg, _output);
			_output = ParseAvg(_theDg, _output);
			_output = ParseNb(_theDg, _output);
			_output = ParseMax(_theDg, _output);
			_output = ParseMin(_theDg, _output);
			// ParseCells reads any piece holding ':' after its first character as a cell pair, so
			// it is skipped once NOW has put a time into the text.
			if (!_withTimes)
			{
				_output = ParseCells(_theDg, _output);
			}
		}



		#region Assistants protected
		/// <summary>
		/// Trie une chaîne de cellule du type "C10" ou "C11:C12"
		/// </summary>
		/// <param name="InputArray">Un tableau du type string[4] contenant les coordonnées des cellules CelulX1 CelulY1 CelulX2 CelulY2</param>
		/// <returns>Un tableau de type int[4] dans le bon ordre (c'est à dire X1 inférieur à X2 et Y1 inférieur à Y2)</returns>
		private static int[] SortCellArray(string[] InputArray)
		{
			// Each axis is ordered on its own. Example: {"3","5","1","2"} gives {1, 2, 3, 5}. At
			// least four entries are needed, extra ones are ignored, and int.Parse throws on any
			// non-numeric entry.
			int[] coord = {0, 0, 0, 0};
			
			int x1 = int.Parse(InputArray[0]);
			int y1 = int.Parse(InputArray[1]);
			int x2 = int.Parse(InputArray[2]);
			int y2 = int.Parse(InputArray[3]);
			if(x1 <= x2)
			{
				coord[0] = x1;
				coord[2] = x2;
			}
			else
			{
				coord[0] = x2;
				coord[2] = x1;
			}
			
			if(y1 <= y2)
			{
				coord[1] = y1;
				coord[3] = y2;
			}
			else
			{
				coord[1] = y2;
				coord[3] = y1;
			}

			return coord;
		}
		#endregion Assistants protected


		#region Algorithmes de parsing des fonctions :
		/// <summary>
		/// Remplace les strings du type [x:y] par la valeur de la cellule correspondante
		/// </summary>
		private string ParseCells(System.Windows.Forms.DataGrid theDg, string input)
		{
			// Splitting on '[' and ']' turns "[2:3]+[4:1]" into the pieces "", "2:3", "+", "4:1",
			// "". Pieces with ':' past index 0 are read as 1-based pairs and shifted down by one
			// for the grid indexer.
			Regex r = new Regex(@"[\[\]]");
			string[] InputTab = r.Split(input);
			StringBuilder sb = new StringBuilder();
			int ColX;
			int LineY;

			foreach (string element in InputTab)
			{
				if (element.IndexOf(":") > 0)
				{
					// Any parse error or index outside the grid replaces the whole result with
					// "#VAL?", not just the bad reference.
					try
					{
						ColX = int.Parse(element.Split(':')[0]) - 1;
						LineY = int.Parse(element.Split(':')[1]) - 1;
						sb = sb.Append(theDg[ColX, LineY].ToString());
					}
					catch
					{
						// Erreur
						return "#VAL?";
					}
				}
				else
				{
					sb = sb.Append(element);
				}
			}
			return sb.ToString();
		}


		/// <summary>
		/// Analyse une fonction de type SUM([A1:C3],[D5:E5],[G8]) et envoi le résultat
		/// </summary>
		private string ParseSum(System.Windows.Forms.DataGrid theDg, string input)
		{
			string resultat = input;

			// The lazy match stops at the first ')', so parentheses nested inside the arguments
			// end the match early.
			Regex r = new Regex(@"sum\(.*?\)", RegexOptions.IgnoreCase);


			MatchCollection mc = r.Matches(input);
			for(int i=0; i!=mc.Count; i++)
			{
				string s = mc[i].Value;
				if(s != null)
				{
					string replace = s;
					// The pattern ignores case but Replace does not, so upper-casing first lets
					// "sum([" be stripped too. "SUM([1:2],[3:4])" becomes "1:2:3:4". Only its
					// first four numbers, the two corners, are used.
					replace = replace.ToUpper();
					replace = replace.Replace("SUM([", "");
					replace = replace.Replace("])", "");
					replace = replace.Replace("],[", ":");

					string[] tabCoord = replace.Split(':');
					string replaceStr = "";
					int[] tabSorted = SortCellArray(tabCoord);
					// Walks the rectangle column by column. For corners 1:1 and 2:2 with all cells
					// filled this yields "[1:1]+[1:2]+[2:1]+[2:2]". Empty cells are left out.
					for(int j = tabSorted[0]; j <= tabSorted[2]; j++)
					{
						for(int k = tabSorted[1]; k <= tabSorted[3]; k++)
						{
							if(theDg[j-1, k-1].ToString().Length != 0)
							{
								replaceStr = replaceStr + "[" + j + ":" + k + "]+";
							}
						}
					}
					// When every cell is empty no '+' exists, so the sum is 0. The parentheses keep the sum
					// whole inside a longer formula, as AVG does.
					replaceStr = "(" + (replaceStr.Length == 0 ? "0" : replaceStr.Substring(0, replaceStr.LastIndexOf("+"))) + ")";
					// Replace swaps every identical occurrence at once, so a repeated SUM text is
					// expanded on its first match.
					resultat = resultat.Replace(s, replaceStr);
				}
			}
			return resultat;
		}


		/// <summary>
		/// Analyse une fonction de type AVG([A1:C3],[D5:E5],[G8]) et envoi le résultat
		/// </summary>
		private string ParseAvg(System.Windows.Forms.DataGrid theDg, string input)
		{
			string resultat = input;

			Regex r = new Regex(@"avg\(.*?\)", RegexOptions.IgnoreCase);

			MatchCollection mc = r.Matches(input);
			for(int i=0; i!=mc.Count; i++)
			{
				string s = mc[i].Value;
				if(s != null)
				{
					string replace = s;
					replace = replace.ToUpper();
					replace = replace.Replace("AVG([", "");
					replace = replace.Replace("])", "");
					replace = replace.Replace("],[", ":");

					string[] tabCoord = replace.Split(':');
					string replaceStr = "";
					StringBuilder sb = new StringBuilder();
					int cellCount = 0;
					int[] tabSorted = SortCellArray(tabCoord);
					for(int j = tabSorted[0]; j <= tabSorted[2]; j++)
					{
						for(int k = tabSorted[1]; k <= tabSorted[3]; k++)
						{
							if(theDg[j-1, k-1].ToString().Length != 0)
							{
								// Unlike SUM, the cell text is inlined directly rather than as
								// references.
								sb = sb.Append(theDg[j-1, k-1].ToString());
								sb = sb.Append("+");
								cellCount++;
							}
						}
					}
					replaceStr = sb.ToString();
					replaceStr = replaceStr.TrimEnd('+');
					// The divisor counts only the filled cells. For example, 3 and 5 in a 2x2 range with
					// two empty cells give "((3+5)/2)". With no filled cell the average is 0, as for SUM.
					replaceStr = cellCount == 0 ? "(0)" : "((" + replaceStr + ")/" + cellCount + ")";
					resultat = resultat.Replace(s, replaceStr);
				}
			}
			return resultat;
		}


		/// <summary>
		/// Analyse une fonction de type NB([A1:C3],[D5:E5],[G8]) et envoi le résultat
		/// </summary>
		private string ParseNb(System.Windows.Forms.DataGrid theDg, string input)
		{
			string resultat = input;

			Regex r = new Regex(@"nb\(.*?\)", RegexOptions.IgnoreCase);

			MatchCollection mc = r.Matches(input);
			for(int i=0; i!=mc.Count; i++)
			{
				string s = mc[i].Value;
				if(s != null)
				{
					string replace = s;
					replace = replace.ToUpper();
					replace = replace.Replace("NB([", "");
					replace = replace.Replace("])", "");
					replace = replace.Replace("],[", ":");

					string[] tabCoord = replace.Split(':');
					string replaceStr = "";
					int tabSum = 0;
					int[] tabSorted = SortCellArray(tabCoord);
					for(int j = tabSorted[0]; j <= tabSorted[2]; j++)
					{
						for(int k = tabSorted[1]; k <= tabSorted[3]; k++)
						{
							try
							{
								// Only cells parsing as an int greater than zero are counted.
								// Zero, negatives, decimals and text are skipped silently.
								int CellValue = int.Parse(theDg[j-1, k-1].ToString());
								if(CellValue > 0)
								{
									tabSum = tabSum + 1;
								}
							}
							catch
							{
							}
						}
					}
					replaceStr = tabSum.ToString();
					resultat = resultat.Replace(s, replaceStr);
				}
			}
			return resultat;
		}


		/// <summary>
		/// Analyse une fonction de type MAX([A1:C3],[D5:E5],[G8]) et envoi le résultat
		/// </summary>
		private string ParseMax(System.Windows.Forms.DataGrid theDg, string input)
		{
			string resultat = input;

			Regex r = new Regex(@"max\(.*?\)", RegexOptions.IgnoreCase);

			MatchCollection mc = r.Matches(input);
			for(int i=0; i!=mc.Count; i++)
			{
				string s = mc[i].Value;
				if(s != null)
				{
					string replace = s;
					replace = replace.ToUpper();
					replace = replace.Replace("MAX([", "");
					replace = replace.Replace("])", "");
					replace = replace.Replace("],[", ":");

					string[] tabCoord = replace.Split(':');
					string replaceStr = "";
					int maxValue;
					int[] tabSorted = SortCellArray(tabCoord);
					try
					{
						// The seed is the first corner cell, or the lowest int when it is not an int,
						// so any int cell replaces it. Non-int cells are skipped, and a range with no
						// int cell gives 0.
						maxValue = int.Parse(theDg[tabSorted[0]-1, tabSorted[1]-1].ToString());
					}
					catch
					{
						maxValue = int.MinValue;
					}
					for(int j = tabSorted[0]; j <= tabSorted[2]; j++)
					{
						for(int k = tabSorted[1]; k <= tabSorted[3]; k++)
						{
							try
							{
								int CellValue = int.Parse(theDg[j-1, k-1].ToString());
								if(CellValue > maxValue)
								{
									maxValue = CellValue;
								}
							}
							catch
							{
							}
						}
					}
					replaceStr = (maxValue == int.MinValue ? 0 : maxValue).ToString();
					resultat = resultat.Replace(s, replaceStr);
				}
			}
			return resultat;
		}

		/// <summary>
		/// Analyse une fonction de type MIN([A1:C3],[D5:E5],[G8]) et envoi le résultat
		/// </summary>
		private string ParseMin(System.Windows.Forms.DataGrid theDg, string input)
		{
			string resultat = input;

			Regex r = new Regex(@"min\(.*?\)", RegexOptions.IgnoreCase);

			MatchCollection mc = r.Matches(input);
			for(int i=0; i!=mc.Count; i++)
			{
				string s = mc[i].Value;
				if(s != null)
				{
					string replace = s;
					replace = replace.ToUpper();
					replace = replace.Replace("MIN([", "");
					replace = replace.Replace("])", "");
					replace = replace.Replace("],[", ":");

					string[] tabCoord = replace.Split(':');
					string replaceStr = "";
					int minValue;
					int[] tabSorted = SortCellArray(tabCoord);
					try
					{
						// The seeding works as in MAX, with the highest int in place of the lowest.
						minValue = int.Parse(theDg[tabSorted[0]-1, tabSorted[1]-1].ToString());
					}
					catch
					{
						minValue = int.MaxValue;
					}
					for(int j = tabSorted[0]; j <= tabSorted[2]; j++)
					{
						for(int k = tabSorted[1]; k <= tabSorted[3]; k++)
						{
							try
							{
								int CellValue = int.Parse(theDg[j-1, k-1].ToString());
								if(CellValue < minValue)
								{
									minValue = CellValue;
								}
							}
							catch
							{
							}
						}
					}
					replaceStr = (minValue == int.MaxValue ? 0 : minValue).ToString();
					resultat = resultat.Replace(s, replaceStr);
				}
			}
			return resultat;
		}


		/// <summary>
		/// Analyse une fonction de type TODAY() et envoi le résultat
		/// </summary>
		private string ParseToday(string input)
		{
			string resultat = input;

			Regex r = new Regex(@"today\(.*?\)", RegexOptions.IgnoreCase);

			MatchCollection mc = r.Matches(input);
			for(int i=0; i!=mc.Count; i++)
			{
				string s = mc[i].Value;
				if(s != null)
				{
					// The date uses the current culture's short format. Anything between the
					// parentheses is dropped.
					resultat = resultat.Replace(s, DateTime.Today.ToShortDateString());
					_withDates = true;
				}
			}
			return resultat;
		}

		
		/// <summary>
		/// Analyse une fonction de type NOW() et envoi le résultat
		/// </summary>
		private string ParseNow(string input)
		{
			string resultat = input;

			Regex r = new Regex(@"now\(.*?\)", RegexOptions.IgnoreCase);

			MatchCollection mc = r.Matches(input);
			for(int i=0; i!=mc.Count; i++)
			{
				string s = mc[i].Value;
				if(s != null)
				{
					resultat = resultat.Replace(s, DateTime.Now.ToShortTimeString());
					// Setting _withTimes makes ParseAllFunctions skip ParseCells for this run.
					_withDates = true;
					_withTimes = true;
				}
			}
			return resultat;
		}
		#endregion Algorithmes de parsing des fonctions
	}
}
