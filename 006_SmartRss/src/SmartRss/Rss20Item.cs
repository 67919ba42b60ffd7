/*
 * Holds one feed item. Guid and DisplayAuthor derive their values from other fields, and
 * NoPubDate, IsRead and NewlyAdded steer how Rss20ItemCollection.Insert merges refreshed items.
 */
using System;

namespace SmartRss
{
	public class Rss20Item
	{
		#region constructor, data members and properties
		private string _title = String.Empty;
		public string Title
		{
			get {return _title;}
			set {_title = value;}
		}

		private string _link = String.Empty;
		public string Link
		{
			get {return _link;}
			set {_link = value;}
		}

		private string _description = String.Empty;
		public string Description
		{
			get {return _description;}
			set {_description = value;}
		}

		private string _author = String.Empty;
		public string Author
		{
			get {return _author;}
			set {_author = value;}
		}

		public string DisplayAuthor
		{
			get
			{
				// When the author parses as a valid email address, its display name is returned;
				// otherwise the raw author text is returned.
				EmailAddress email = new EmailAddress(_author);
				if (email.IsValid)
				{
					return email.DisplayName;
				}

				return _author;
			}
		}

		private string _guid = String.Empty;
		public string Guid
		{
			get
			{
				// An empty guid falls back to the title, so FindIndexByGuid matches items that
				// have no guid by their title.
				if (_guid != "")
					return _guid;
				else return Title;
			}
			set
			{
				_guid = value;
			}
		}

		private DateTime _pubDate;
		public DateTime PubDate
		{
			get {return _pubDate;}
			set {_pubDate = value;}
		}

		/// <summary>
		/// Names the description file under config.SubDataPath that Rss20ItemCollection reads and
		/// deletes.
		/// </summary>
		private string _desFileName = String.Empty;
		public string DesFileName
		{
			get {return _desFileName;}
			set {_desFileName = value;}
		}

		private Enclosure _enclosure;
		public Enclosure Enclosure
		{
			get {return _enclosure;}
			set {_enclosure = value;}
		}

		/// <summary>
		/// This stays true until a reader finds a date; undated items are merged by comparing their
		/// description content.
		/// </summary>
		private bool _noPubDate = true;
		public bool NoPubDate
		{
			get {return _noPubDate;}
			set {_noPubDate = value;}
		}

		private bool _isRead = false;
		public bool IsRead
		{
			get {return _isRead;}
			set {_isRead = value;}
		}

		private bool _newlyAdded = true;
		public bool NewlyAdded
		{
			get {return _newlyAdded;}
			set {_newlyAdded = value;}
		}
		#endregion

		#region constructor
		public Rss20Item()
		{
		}
		#endregion		
	}
}
