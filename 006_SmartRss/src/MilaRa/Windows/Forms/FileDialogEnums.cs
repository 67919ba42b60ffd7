using System.IO;
using System.Windows.Forms;


namespace MilaRa.Windows.Forms
{
	/// <summary>
	/// FileDialog takes this mode. The settings form uses SelectDirPath to pick a folder.
	/// </summary>
	public enum FileDialogModes
	{
		SelectDirPath = 0,
		OpenFile = 1
	}


	#region Enumeration for the selection mode
	
	/// <summary>
	/// Types of the listview items
	/// </summary>
	public enum FileTypes
	{
		/// <summary>
		/// A file type
		/// </summary>
		File,
		/// <summary>
		/// A directory type
		/// </summary>
		Directory,
		/// <summary>
		/// The parent directory
		/// </summary>
		ParentDirectory
	}
	#endregion
}
