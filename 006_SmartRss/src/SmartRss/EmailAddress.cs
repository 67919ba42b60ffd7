/*
 * Looks for an e-mail address inside a string, with an optional name before it or in parentheses
 * after it, and records whether one was found and which name to show.
 */
using System.Text.RegularExpressions;

namespace SmartRss
{
	/// <summary>
	/// Summary description for EmailAddress.
	/// </summary>
	public class EmailAddress
	{
		#region email pattern

       private string pattern = @"((?<Name1>[\w\s]*)?\s+)?(?<Email>\<{0,1}[-\.\w^@]+@(?:[-\w]+\.)+[A-Za-z]{2,4}\>{0,1})(\s+\(?(?<Name2>[\w\s]*)\)?)?";

		private bool _isValid;
		private string name;

	   #endregion

		public EmailAddress(string inputStr)
		{
			Regex emailPattern = new Regex(pattern);
			// IsMatch is unanchored, so an address anywhere in the input counts; with no match,
			// IsValid stays false and DisplayName stays null.
			if(emailPattern.IsMatch(inputStr))
			{
				_isValid = true;
				Match emailMatch = emailPattern.Match(inputStr);
				// A name before the address wins over one after it; with neither, the matched
				// address itself is shown, angle brackets included.
				if(emailMatch.Groups["Name1"].Value != "" )
				{
					DisplayName = emailMatch.Groups["Name1"].Value;
				}
				else if(emailMatch.Groups["Name2"].Value != "")
				{
					DisplayName = emailMatch.Groups["Name2"].Value;
				}
				else
				{
					DisplayName = emailMatch.Groups["Email"].Value;
				}
			}
		}

		public bool IsValid
		{
			get {return _isValid;}
			set {_isValid = value;}
		}

		public string DisplayName
		{
			get {return name;}
			set{name = value;}
		}
	}
}
