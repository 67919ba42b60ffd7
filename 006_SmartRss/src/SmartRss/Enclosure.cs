using System;

namespace SmartRss
{
	/// <summary>
	/// Summary description for Enclosure.
	/// </summary>
	public class Enclosure
	{
		protected string _url;
		protected string _type;
		protected long _length;

		/// <summary>
		/// Length is kept as given, with no check for negative or zero values.
		/// </summary>
		public Enclosure(string url, string type, long length)
		{
			_url = url;
			_type = type;
			_length = length;
		}

		/// <summary>
		/// URL of the enclosure file
		/// </summary>
		public string Url
		{
			get{ return _url;}
			set{ _url = value;}
		}

		/// <summary>
		/// File type
		/// </summary>
		public string Type
		{
			get{ return _type;}
			set{ _type = value;}
		}

		/// <summary>
		/// File length
		/// </summary>
		public long Length
		{
			get{ return _length;}
			set{ _length = value;}
		}
	}
}
