/*
 * Holds a file path, row and column counts and a modified flag, and derives the file name,
 * extension and type from the path; an empty path means nothing is loaded.
 */
using System;

namespace SPExcel
{
	public class CustomFile
	{
		private bool modified;
		private int rows, columns;
		private string path = "";

		public CustomFile() {	}

		public bool Loaded
		{
			get
			{
				if (path.Length > 0)
				{
					return true;
				}
				else
				{
					return false;
				}
			}
		}

		public string Extension
		{
			get
			{
				// When the path has no dot, LastIndexOf returns -1, so the +1 yields 0 and the
				// whole path comes back.
				return path.Substring(path.LastIndexOf(".")+1);
			}
		}

		public string Name
		{
			get
			{
				// Splits only on backslash, so with no backslash the whole path is returned.
				return path.Substring(path.LastIndexOf("\\") + 1);
			}
		}

		public string Path
		{
			get
			{
				return this.path;
			}
			set
			{
				this.path = value;
			}
		}

		public FileTypes Type
		{
			get
			{
				// The match is exact and case-sensitive, so "CSV" or any other extension maps to
				// folder.
				switch(Extension)
				{
					case "csv":
						return FileTypes.csv;
				}
				return FileTypes.folder;
			}
		}

		public bool Modified
		{
			get
			{
				return this.modified;
			}
			set
			{
				this.modified = value;
			}
		}

		public int Rows
		{
			get
			{
				return this.rows;
			}
			set
			{
				this.rows = value;
			}
		}

		public int Columns
		{
			get
			{
				return this.columns;
			}
			set
			{
				this.columns = value;
			}
		}

		public enum FileTypes : int
		{
			folder = 0,
			csv = 1
		}
	}
}
