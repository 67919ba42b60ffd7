using System;
using System.Globalization;

namespace SPExcel
{
	/// <summary>
	/// Calcule une expression : + - * /, parenthèses, nombres avec un point décimal et les fonctions
	/// SIN COS TAN ARCSIN ARCCOS ARCTAN SQRT FLOOR CEILING LOG LOG10 LN ROUND ABS NEG POS (en radians,
	/// majuscules ou minuscules). Lève une exception si l'expression n'est pas valide.
	/// </summary>
	public class Evaluator
	{
		private string text;
		private int pos;

		public string evaluate(string expression)
		{
			text = expression.ToUpper(CultureInfo.InvariantCulture);
			pos = 0;
			double result = Sum();
			Skip();
			if(pos < text.Length) throw new FormatException("Unexpected '" + text[pos] + "' in " + expression);
			if(Double.IsNaN(result) || Double.IsInfinity(result)) throw new ArithmeticException("No value for " + expression);
			return result.ToString("G15", CultureInfo.InvariantCulture);
		}

		private void Skip()
		{
			while(pos < text.Length && Char.IsWhiteSpace(text[pos])) pos++;
		}

		private bool Take(char c)
		{
			Skip();
			if(pos < text.Length && text[pos] == c) { pos++; return true; }
			return false;
		}

		// sum := product { ('+'|'-') product }
		private double Sum()
		{
			double v = Product();
			while(true)
			{
				if(Take('+')) v += Product();
				else if(Take('-')) v -= Product();
				else return v;
			}
		}

		// product := unary { ('*'|'/') unary }
		private double Product()
		{
			double v = Unary();
			while(true)
			{
				if(Take('*')) v *= Unary();
				else if(Take('/')) v /= Unary();
				else return v;
			}
		}

		// unary := ('-'|'+') unary | number | '(' sum ')' | NAME '(' sum ')'
		private double Unary()
		{
			if(Take('-')) return -Unary();
			if(Take('+')) return Unary();
			if(Take('('))
			{
				double v = Sum();
				if(!Take(')')) throw new FormatException("Missing ')'");
				return v;
			}
			int start = pos;
			if(pos < text.Length && Char.IsLetter(text[pos]))
			{
				while(pos < text.Length && Char.IsLetterOrDigit(text[pos])) pos++;
				string name = text.Substring(start, pos - start);
				if(!Take('(')) throw new FormatException("Missing '(' after " + name);
				double x = Sum();
				if(!Take(')')) throw new FormatException("Missing ')' after " + name);
				return Function(name, x);
			}
			while(pos < text.Length && (Char.IsDigit(text[pos]) || text[pos] == '.')) pos++;
			return Double.Parse(text.Substring(start, pos - start), NumberStyles.AllowDecimalPoint, CultureInfo.InvariantCulture);
		}

		private static double Function(string name, double x)
		{
			switch(name)
			{
				case "SIN": return Math.Sin(x);
				case "COS": return Math.Cos(x);
				case "TAN": return Math.Tan(x);
				case "ARCSIN": return Math.Asin(x);
				case "ARCCOS": return Math.Acos(x);
				case "ARCTAN": return Math.Atan(x);
				case "SQRT": return Math.Sqrt(x);
				case "FLOOR": return Math.Floor(x);
				case "CEILING": return Math.Ceiling(x);
				case "LOG":
				case "LOG10": return Math.Log10(x);
				case "LN": return Math.Log(x);
				case "ROUND": return Math.Round(x, MidpointRounding.AwayFromZero);
				case "ABS": return Math.Abs(x);
				// NEG rend le nombre négatif, POS le rend positif.
				case "NEG": return -Math.Abs(x);
				case "POS": return Math.Abs(x);
			}
			throw new FormatException("Unknown function " + name);
		}
	}
}
