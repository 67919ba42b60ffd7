using System;
using System.IO;
using System.Net;
using System.Resources;
using System.Windows.Forms;

namespace SmartRss
{
	/// <summary>
	/// Looks, at most once a day (LastVersionCheckDate), at the version file on MilaRa's feed host
	/// and tells the user when it names a newer version. Runs on its own thread; every failure is
	/// swallowed.
	/// </summary>
	public class VersionChecker
	{
		public const string VersionUrl = "http://www.milara.example/Feeds/SmartRssVersion.txt";
		private SmartRssConfig _config;
		private ResourceManager _resManager;

		public VersionChecker(SmartRssConfig config, ResourceManager resManager)
		{
			_config = config;
			_resManager = resManager;
		}

		/// <summary>
		/// The newer version the file names, or null (not due, not newer, or no answer).
		/// </summary>
		public Version Check()
		{
			try
			{
				DateTime last = Helper.ParseDateTime(_config.LastVersionCheckDate);
				if (last != DateTime.MinValue && DateTime.Now - last < TimeSpan.FromDays(1))
				{
					return null;
				}
				WebRequest request = WebRequest.Create(VersionUrl);
				request.Timeout = 20000;
				string text;
				using (WebResponse response = request.GetResponse())
				using (StreamReader reader = new StreamReader(response.GetResponseStream()))
				{
					text = reader.ReadLine();
				}
				_config.LastVersionCheckDate = DateTime.Now.ToString("yyyy/MM/dd HH:mm:ss");
				_config.SaveConfigToFile();
				Version latest = new Version(text.Trim());
				return latest > typeof(VersionChecker).Assembly.GetName().Version ? latest : null;
			}
			catch
			{
				return null;
			}
		}

		public void TimedVersionCheckProc()
		{
			try
			{
				// A check that is still waiting for the network does not keep the program alive.
				System.Threading.Thread.CurrentThread.IsBackground = true;
				Version latest = Check();
				if (latest == null || Application.OpenForms.Count == 0)
				{
					return;
				}
				string msg = "A new version of SmartRss ({0}) is available at www.milara.example.";
				msg = string.Format(Helper.GetLocalizedString("msgNewVersion", _config.Lang, msg, _resManager), latest);
				Form main = Application.OpenForms[0];
				main.BeginInvoke(new MethodInvoker(delegate { MessageBox.Show(msg, "SmartRss", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1); }));
			}
			catch
			{
			}
		}
	}
}
