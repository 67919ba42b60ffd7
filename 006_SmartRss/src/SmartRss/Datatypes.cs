using System.Runtime.InteropServices;


namespace SmartRss
{
	#region Enumerations

	/// <summary>
	/// Days
	/// </summary>
    public enum Days
    {
        /// <summary>
        /// None takes 0, so Monday is 1 and Sunday is 7.
        /// </summary>
        None,
        Monday,
        Tuesday,
        Wednesday,
        Thursday,
        Friday,
        Saturday,
        Sunday
    }

	/// <summary>
	/// Input modes for text editing
	/// </summary>
    public enum InputMode
	{
		/// <summary>
		/// Spell input
		/// </summary>
        Spell,
		/// <summary>
		/// T9
		/// </summary>
        T9,
		/// <summary>
		/// Numbers
		/// </summary>
        Numbers,
		/// <summary>
		/// Text
		/// </summary>
        Text
	}

    /// <summary>
    /// Values follow member order, from Stopped = 0 to Deleting = 8. Inserting a member shifts
    /// every later value.
    /// </summary>
    public enum PodcastShowState
    {
        Stopped,
        Downloading,
        Completed,
        Waiting,
        Paused,
        Failed,
        UnKnown,
        Stopping,
        Deleting
    }

    /// <summary>
    /// Values follow member order, from Queued = 0 to Failed = 3.
    /// </summary>
    public enum RetrieveState
    {
        Queued,
        Retrieving,
        Succeed,
        Failed
    }

	#endregion

	#region Structures

	/// <summary>
	/// Statistics for the dish space of a drive
	/// </summary>
	[StructLayout(LayoutKind.Sequential)]
	public struct DiskFreeSpace
	{
		/// <summary>
		/// Available free space
		/// </summary>
		public long FreeBytesAvailable;
		/// <summary>
		/// The total space capacity
		/// </summary>
		public long TotalBytes;
		public long TotalFreeBytes;
	}

	/// <summary>
	/// Sequential layout keeps x before y in memory when the struct is passed to native code.
	/// </summary>
	[StructLayout(LayoutKind.Sequential)]
	public struct POINT
	{
		public int x; 
		public int y;
	};
	#endregion

	#region Delegates

	/// <summary>
	/// This delegate can be used to invoke a generic method on the GUI thread
	/// </summary>
	public delegate void MethodCallInvoker(object[] o);

	public delegate void KeyProc(int key);

	#endregion

}
