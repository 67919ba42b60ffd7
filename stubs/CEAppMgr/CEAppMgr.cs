// Stand-in for CEAppMgr.exe, the application manager of Microsoft ActiveSync (not to be had here).
// It installs nothing: it appends one line per start, "<count>\t<arg>\t<arg>...", to the file named by the
// environment variable CEAPPMGR_LOG, or to CEAppMgr.log beside this program.
using System;
using System.IO;

static class CEAppMgr
{
	static void Main(string[] args)
	{
		string log = Environment.GetEnvironmentVariable("CEAPPMGR_LOG");
		if (string.IsNullOrEmpty(log))
			log = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "CEAppMgr.log");
		File.AppendAllText(log, args.Length + "\t" + string.Join("\t", args) + Environment.NewLine);
	}
}
