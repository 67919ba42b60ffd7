using System;
using System.Collections;
using System.IO;
using System.Threading;
using Microsoft.Win32;
using Xunit;

// The installer's two jobs, raised through its own Install/Uninstall events, against a Mono registry in a temp
// folder that names the application manager stand-in (CEAppMgr.exe, beside these tests).
public class InstallerTests
{
	const string AppPaths = @"HKEY_LOCAL_MACHINE\Software\Microsoft\Windows\CurrentVersion\App Paths\CEAppMgr.exe";
	const string Apps = @"SOFTWARE\Microsoft\Windows CE Services\AppMgr\Apps";
	static readonly string Here = AppDomain.CurrentDomain.BaseDirectory;
	static readonly string Log = Path.Combine(Path.GetTempPath(), "ceappmgr-" + Guid.NewGuid().ToString("N") + ".log");

	static InstallerTests()
	{
		Environment.SetEnvironmentVariable("MONO_REGISTRY_PATH", Path.Combine(Path.GetTempPath(), "ci-reg-" + Guid.NewGuid().ToString("N")));
		Environment.SetEnvironmentVariable("CEAPPMGR_LOG", Log);
		Registry.SetValue(AppPaths, "", Path.Combine(Here, "CEAppMgr.exe"));
	}

	static string AppManagerStart()
	{
		// Waits up to 300 × 100 ms, about 30 s, for the log, then 200 ms more so the append has
		// finished; deleting the log leaves the next test a clean start.
		for (int i = 0; i < 300 && !File.Exists(Log); i++) Thread.Sleep(100);
		Thread.Sleep(200);
		string line = File.ReadAllText(Log).TrimEnd('\r', '\n');
		File.Delete(Log);
		return line;
	}

	// What the host (installutil) does around Install/Uninstall: Mono's Installer raises no events itself.
	class Host : CustomInstaller.Installer
	{
		public void RunInstall(IDictionary s) { OnBeforeInstall(s); Install(s); OnAfterInstall(s); }
		public void RunUninstall(IDictionary s) { OnBeforeUninstall(s); Uninstall(s); OnAfterUninstall(s); }
	}

	[Fact]
	public void InstallStartsTheAppManagerWithShopEdgeIni()
	{
		using (var installer = new Host())
			installer.RunInstall(new Hashtable());
		string ini = Path.Combine(Path.GetDirectoryName(typeof(CustomInstaller.Installer).Assembly.Location), "ShopEdge.ini");
		Assert.Equal("1\t" + ini, AppManagerStart());
	}

	[Fact]
	public void UninstallStartsTheAppManagerBareAndRemovesTheAppsKey()
	{
		// The key is created first, so the Null check below proves that uninstall removed it
		// rather than that it was never there.
		Registry.LocalMachine.CreateSubKey(Apps + @"\TELTARO Software ShopEdge 3.0").Close();
		using (var installer = new Host())
			installer.RunUninstall(new Hashtable());
		Assert.Equal("0\t", AppManagerStart());
		Assert.Null(Registry.LocalMachine.OpenSubKey(Apps + @"\TELTARO Software ShopEdge 3.0"));
	}
}
