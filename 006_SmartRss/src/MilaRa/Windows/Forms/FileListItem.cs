/*
 * Holds one file-list entry: its full path, its kind, and its icon once loaded. It also builds the
 * name shown for it. That name is the part after the last '\' or '/'. Directories are wrapped in
 * brackets, and a parent-directory entry always shows "[..]".
 */
using System;
using System.Drawing;

namespace MilaRa.Windows.Forms
{	
	public class FileListItem
	{
		private string _fullPathName = string.Empty;
		private FileTypes _fileType = FileTypes.File;
        private System.Drawing.Icon _fileIcon = null;

        public FileListItem(string fullPathName, FileTypes fileType)
        {
            FullPathName = fullPathName;
            FileType = fileType;
        }

		/// <summary>
		/// Example: "C:\data\music" as a Directory gives "[music]". "a.txt" with no separator and
		/// as a File gives "a.txt".
		/// </summary>
		public string FileName
		{
			get
			{
				string prefix = "";
				string suffix = "";
				if (FileType == FileTypes.Directory)
				{
					prefix = "[";
					suffix = "]";
				}
				// A parent-directory entry ignores its path completely.
				if (FileType == FileTypes.ParentDirectory)
				{
					return "[..]";
				}
				// Both Windows and Unix separators are accepted, so paths of either style yield
				// the last segment.
				int lastIndexOfSeparator = FullPathName.LastIndexOfAny(new char[] { '\\', '/' });
				if (lastIndexOfSeparator >= 0)
				{
					return prefix + FullPathName.Substring(lastIndexOfSeparator + 1) + suffix;
				}
				else
				{
					return prefix + FullPathName + suffix;
				}
			}
		}
		
		public string FullPathName
		{
			get{return _fullPathName;}
			set{_fullPathName = value;}
		}
		
		public FileTypes FileType
		{
			get{return _fileType;}
			set{_fileType = value;}
		}

        /// <summary>
        /// Null until the owning list first measures this item and loads the icon.
        /// </summary>
        public System.Drawing.Icon FileIcon {
            get { return _fileIcon; }
            set { _fileIcon = value; }
        }
	}
}
