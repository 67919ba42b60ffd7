namespace SmartDeviceTest
{
	/// <summary>
	/// One programme of the listing: start time "HH:MM", title, and whether the day file has Info for it.
	/// </summary>
	public class TVItem
	{
		public string Time;
		public string Prog;
		public bool fInfo;

		public TVItem(string time, string prog, bool fInfo)
		{
			this.Time = time;
			this.Prog = prog;
			this.fInfo = fInfo;
		}

		public override string ToString()
		{
			return Time + " " + Prog;
		}
	}
}
