/*
 * Estimates how text wraps in a fixed-width label by adding up per-character widths from a lookup
 * table, without drawing anything. The two static factories fill that table with widths for two
 * font sizes. A bare constructor leaves the table empty, so every character then counts as 7.
 * GetNumberOfLines adds widths as it walks the string and starts a new line once the total reaches
 * Width. It then rewinds to the last space or hyphen so the whole word moves down. GetTotalLength
 * gives the unwrapped total using the same measure.
 */
using System.Collections;

namespace MelvoVio.ShopEdge.UI
{
	/// <summary>
	/// Text wrapper class contains properties to avoid text wrapping
	/// based on the current device resolution
	/// IMPORTANT: the logic won't work for the spaces at the end of the string
	/// </summary>
	public class TextWrapper
	{
		/// <summary>
		/// Uses the same units as the table widths. A line ends as soon as its running total
		/// reaches this value, not only when it passes it.
		/// </summary>
		private int width = 220;
		public int Width
		{
			get {return width;}
			set {width = value;}
		}
		/// <summary>
		/// Added after every character, including the last, so each character costs its table width
		/// plus one.
		/// </summary>
		private int widthOfSpaceBetweenCharacters = 1;
		/// <summary>
		/// A line may break after these characters. The break character stays on the earlier line
		/// because counting resumes just past it.
		/// </summary>
		private char[] breakCharacters = {' ', '-'};
		/// <summary>
		/// Keys are boxed chars plus the string "**" for the fallback width. A string key never
		/// equals a char key, so no real character can shadow the fallback.
		/// </summary>
		private Hashtable characterWidthTable = new Hashtable();

		/// <summary>
		/// Returns at least 1, even for an empty string. Example with InitializeWrapperNina9Bold
		/// and Width 30 on "abc def": a, b, c and the space take the total from 1 to 8, 15, 21 and
		/// 24. Then d makes 31, so the count becomes 2 and the backward scan from index 4 finds the
		/// space at 3. The loop then re-measures d, e and f as 8, 15 and 20, which stays below 30,
		/// so the result is 2.
		/// </summary>
		public int GetNumberOfLines(string text)
		{
			int numberOfLines = 1;
			int lineLength = 1; // assume the marker at the beginning
			int lineStart = 0;
			for (int index = 0; index < text.Length; index++)
			{
				char currentChar = text[index];
				int currentCharLength = GetWidthOfChar(currentChar);

				lineLength += currentCharLength + widthOfSpaceBetweenCharacters;
				if (lineLength >= width)
				{
					numberOfLines++;
					// Each new line restarts at 1, matching the starting allowance for the marker.
					lineLength = 1;
					int breakIndex = FindPreviousBreakingCharIndex(text, index);
					// words longer than a line are broken where the line ends
					if (breakIndex > lineStart)
					{
						// Moving index back to the break makes the for loop resume at breakIndex +
						// 1, so the moved word is measured again on the new line.
						index = breakIndex;
					}
					// Records where this line began, so a later search cannot reuse a break
					// character that already ended an earlier line. When no break was found, the
					// overflowing character stays counted on the finished line and the next line
					// starts after it.
					lineStart = index;
				}
			}
			return numberOfLines;
		}
		
		/// <summary>
		/// Adds the same per-character cost as GetNumberOfLines but never wraps, so the result can
		/// be compared with Width. With Nina9Bold, "abc" gives 1 + 7 + 7 + 6 = 21, and an empty
		/// string gives 1.
		/// </summary>
		public int GetTotalLength(string text)
		{
			int lineLength = 1; // assume the marker at the beginning
			for (int index = 0; index < text.Length; index++)
			{
				char currentChar = text[index];
				int currentCharLength = GetWidthOfChar(currentChar);
				lineLength += currentCharLength + widthOfSpaceBetweenCharacters;
			}
			return lineLength;
		}

		/// <summary>
		/// Fills a new instance with widths for letters, digits, some punctuation and symbols, and
		/// leaves Width at 220. Characters not listed, such as '.' or '?', take the "**" width of
		/// 7.
		/// </summary>
		public static TextWrapper InitializeWrapperNina9Bold()
		{
			TextWrapper wrapper = new TextWrapper();
			// upper case
			wrapper.characterWidthTable['A'] = 7;
			wrapper.characterWidthTable['B'] = 7;
			wrapper.characterWidthTable['C'] = 6;
			wrapper.characterWidthTable['D'] = 7;
			wrapper.characterWidthTable['E'] = 6;
			wrapper.characterWidthTable['F'] = 5;
			wrapper.characterWidthTable['G'] = 7;
			wrapper.characterWidthTable['H'] = 6;
			wrapper.characterWidthTable['I'] = 4;
			wrapper.characterWidthTable['J'] = 5;
			wrapper.characterWidthTable['K'] = 6;
			wrapper.characterWidthTable['L'] = 5;
			wrapper.characterWidthTable['M'] = 9;
			wrapper.characterWidthTable['N'] = 7;
			wrapper.characterWidthTable['O'] = 7;
			wrapper.characterWidthTable['P'] = 6;
			wrapper.characterWidthTable['Q'] = 7;
			wrapper.characterWidthTable['R'] = 7;
			wrapper.characterWidthTable['S'] = 6;
			wrapper.characterWidthTable['T'] = 6;
			wrapper.characterWidthTable['U'] = 7;
			wrapper.characterWidthTable['V'] = 7;
			wrapper.characterWidthTable['W'] = 9;
			wrapper.characterWidthTable['X'] = 6;
			wrapper.characterWidthTable['Y'] = 6;
			wrapper.characterWidthTable['Z'] = 5;

			// lower case
			wrapper.characterWidthTable['a'] = 6;
			wrapper.characterWidthTable['b'] = 6;
			wrapper.characterWidthTable['c'] = 5;
			wrapper.characterWidthTable['d'] = 6;
			wrapper.characterWidthTable['e'] = 6;
			wrapper.characterWidthTable['f'] = 4;
			wrapper.characterWidthTable['g'] = 6;
			wrapper.characterWidthTable['h'] = 6;
			wrapper.characterWidthTable['i'] = 2;
			wrapper.characterWidthTable['j'] = 3;
			wrapper.characterWidthTable['k'] = 6;
			wrapper.characterWidthTable['l'] = 2;
			wrapper.characterWidthTable['m'] = 8;
			wrapper.characterWidthTable['n'] = 6;
			wrapper.characterWidthTable['o'] = 6;
			wrapper.characterWidthTable['p'] = 6;
			wrapper.characterWidthTable['q'] = 6;
			wrapper.characterWidthTable['r'] = 4;
			wrapper.characterWidthTable['s'] = 5;
			wrapper.characterWidthTable['t'] = 4;
			wrapper.characterWidthTable['u'] = 6;
			wrapper.characterWidthTable['v'] = 6;
			wrapper.characterWidthTable['w'] = 8;
			wrapper.characterWidthTable['x'] = 6;
			wrapper.characterWidthTable['y'] = 6;
			wrapper.characterWidthTable['z'] = 5;

			// digits
			wrapper.characterWidthTable['1'] = 6;
			wrapper.characterWidthTable['2'] = 6;
			wrapper.characterWidthTable['3'] = 6;
			wrapper.characterWidthTable['4'] = 6;
			wrapper.characterWidthTable['5'] = 6;
			wrapper.characterWidthTable['6'] = 6;
			wrapper.characterWidthTable['7'] = 6;
			wrapper.characterWidthTable['8'] = 6;
			wrapper.characterWidthTable['9'] = 6;
			wrapper.characterWidthTable['0'] = 6;

			// punctuation
			wrapper.characterWidthTable[','] = 2;
			wrapper.characterWidthTable['-'] = 3;
			wrapper.characterWidthTable[':'] = 2;
			wrapper.characterWidthTable[';'] = 3;
			wrapper.characterWidthTable['!'] = 2;

			// misc
			wrapper.characterWidthTable['@'] = 11;
			wrapper.characterWidthTable['#'] = 7;
			wrapper.characterWidthTable['$'] = 6;
			wrapper.characterWidthTable['%'] = 12;
			wrapper.characterWidthTable['^'] = 8;
			wrapper.characterWidthTable['_'] = 3;
			wrapper.characterWidthTable['*'] = 5;
			wrapper.characterWidthTable['('] = 4;
			wrapper.characterWidthTable[')'] = 4;
			wrapper.characterWidthTable['+'] = 6;
			wrapper.characterWidthTable['='] = 6;
			wrapper.characterWidthTable['/'] = 5;
			wrapper.characterWidthTable['\\'] = 5;
			wrapper.characterWidthTable['>'] = 6;
			wrapper.characterWidthTable['<'] = 6;
			wrapper.characterWidthTable['"'] = 5;
			wrapper.characterWidthTable['|'] = 3;
			wrapper.characterWidthTable['{'] = 5;
			wrapper.characterWidthTable['}'] = 5;
			wrapper.characterWidthTable['['] = 4;
			wrapper.characterWidthTable[']'] = 4;
			wrapper.characterWidthTable['\''] = 4;
			wrapper.characterWidthTable['~'] = 8;


			// default for other chars
			wrapper.characterWidthTable[' '] = 2;
			// GetWidthOfChar reads this fallback width for any character not listed above.
			wrapper.characterWidthTable["**"] = 7;

			return wrapper;
		}

		/// <summary>
		/// Same layout with smaller widths. ',' is not listed here, so it falls back to the "**"
		/// width of 5.
		/// </summary>
		public static TextWrapper InitializeWrapperNina8Bold()
		{
			TextWrapper wrapper = new TextWrapper();

			// upper case
			wrapper.characterWidthTable['A'] = 5;
			wrapper.characterWidthTable['B'] = 5;
			wrapper.characterWidthTable['C'] = 5;
			wrapper.characterWidthTable['D'] = 6;
			wrapper.characterWidthTable['E'] = 4;
			wrapper.characterWidthTable['F'] = 4;
			wrapper.characterWidthTable['G'] = 6;
			wrapper.characterWidthTable['H'] = 6;
			wrapper.characterWidthTable['I'] = 4;
			wrapper.characterWidthTable['J'] = 4;
			wrapper.characterWidthTable['K'] = 5;
			wrapper.characterWidthTable['L'] = 4;
			wrapper.characterWidthTable['M'] = 7;
			wrapper.characterWidthTable['N'] = 5;
			wrapper.characterWidthTable['O'] = 6;
			wrapper.characterWidthTable['P'] = 5;
			wrapper.characterWidthTable['Q'] = 6;
			wrapper.characterWidthTable['R'] = 5;
			wrapper.characterWidthTable['S'] = 4;
			wrapper.characterWidthTable['T'] = 5;
			wrapper.characterWidthTable['U'] = 6;
			wrapper.characterWidthTable['V'] = 5;
			wrapper.characterWidthTable['W'] = 8;
			wrapper.characterWidthTable['X'] = 5;
			wrapper.characterWidthTable['Y'] = 4;
			wrapper.characterWidthTable['Z'] = 4;

			// lower case
			wrapper.characterWidthTable['a'] = 4;
			wrapper.characterWidthTable['b'] = 4;
			wrapper.characterWidthTable['c'] = 3;
			wrapper.characterWidthTable['d'] = 4;
			wrapper.characterWidthTable['e'] = 4;
			wrapper.characterWidthTable['f'] = 3;
			wrapper.characterWidthTable['g'] = 4;
			wrapper.characterWidthTable['h'] = 4;
			wrapper.characterWidthTable['i'] = 2;
			wrapper.characterWidthTable['j'] = 2;
			wrapper.characterWidthTable['k'] = 4;
			wrapper.characterWidthTable['l'] = 2;
			wrapper.characterWidthTable['m'] = 7;
			wrapper.characterWidthTable['n'] = 4;
			wrapper.characterWidthTable['o'] = 4;
			wrapper.characterWidthTable['p'] = 4;
			wrapper.characterWidthTable['q'] = 4;
			wrapper.characterWidthTable['r'] = 3;
			wrapper.characterWidthTable['s'] = 3;
			wrapper.characterWidthTable['t'] = 3;
			wrapper.characterWidthTable['u'] = 4;
			wrapper.characterWidthTable['v'] = 4;
			wrapper.characterWidthTable['w'] = 7;
			wrapper.characterWidthTable['x'] = 4;
			wrapper.characterWidthTable['y'] = 4;
			wrapper.characterWidthTable['z'] = 3;

			// digits
			wrapper.characterWidthTable['1'] = 4;
			wrapper.characterWidthTable['2'] = 5;
			wrapper.characterWidthTable['3'] = 5;
			wrapper.characterWidthTable['4'] = 5;
			wrapper.characterWidthTable['5'] = 5;
			wrapper.characterWidthTable['6'] = 5;
			wrapper.characterWidthTable['7'] = 5;
			wrapper.characterWidthTable['8'] = 5;
			wrapper.characterWidthTable['9'] = 5;
			wrapper.characterWidthTable['0'] = 5;

			// punctuation
			wrapper.characterWidthTable['-'] = 3;
			wrapper.characterWidthTable[':'] = 2;
			wrapper.characterWidthTable[';'] = 2;
			wrapper.characterWidthTable['!'] = 2;

			// misc
			wrapper.characterWidthTable['@'] = 8;
			wrapper.characterWidthTable['#'] = 6;
			wrapper.characterWidthTable['$'] = 5;
			wrapper.characterWidthTable['%'] = 8;
			wrapper.characterWidthTable['^'] = 6;
			wrapper.characterWidthTable['_'] = 3;
			wrapper.characterWidthTable['*'] = 5;
			wrapper.characterWidthTable['('] = 3;
			wrapper.characterWidthTable[')'] = 3;
			wrapper.characterWidthTable['+'] = 5;
			wrapper.characterWidthTable['='] = 5;
			wrapper.characterWidthTable['/'] = 4;
			wrapper.characterWidthTable['\\'] = 4;
			wrapper.characterWidthTable['>'] = 6;
			wrapper.characterWidthTable['<'] = 6;
			wrapper.characterWidthTable['"'] = 5;
			wrapper.characterWidthTable['\''] = 1;
			wrapper.characterWidthTable['|'] = 3;
			wrapper.characterWidthTable['{'] = 4;
			wrapper.characterWidthTable['}'] = 4;
			wrapper.characterWidthTable['['] = 3;
			wrapper.characterWidthTable[']'] = 3;
			wrapper.characterWidthTable['~'] = 5;

			// default for other chars
			wrapper.characterWidthTable[' '] = 2;
			wrapper.characterWidthTable["**"] = 5;
			return wrapper;
		}
		
		/// <summary>
		/// A missing key makes the Hashtable return null, which fails the int test and drops to the
		/// "**" entry. If "**" is missing too, as on an instance made with new TextWrapper(), every
		/// character measures 7.
		/// </summary>
		private int GetWidthOfChar(char character)
		{
			if (characterWidthTable[character] is int)
				return (int)characterWidthTable[character];
			else if (characterWidthTable["**"] is int)
				return (int)characterWidthTable["**"];
			else
				return 7;
		}

		/// <summary>
		/// Scans from index down to 1 and returns the first space or hyphen it meets, so position 0
		/// is never examined. It returns 0 when nothing is found or index is outside the string.
		/// GetNumberOfLines treats 0 as no break, because 0 is never greater than lineStart.
		/// </summary>
		private int FindPreviousBreakingCharIndex(string text, int index)
		{
			for (int i = index; (i > 0) &&(i < text.Length); i--)
			{
				foreach (char character in breakCharacters)
				{
					if (character == text[i])
					{
						return i;
					}
				}
			}
			return 0;
		}

	}
}
