/*
 * Compares the installed application and config versions with the latest ones published online and
 * applies updates. Initialize must run first, because it fills the four version fields.
 * NewApplicationAvailable and NewConfigAvailable compare those fields, and UpdateVersionFile later
 * writes them. An application update only opens the update URL, while a config update downloads a
 * new config file over the local one and then records the new versions.
 */
using System;
using System.Xml;
using System.IO;
using System.Net;
using System.Text;
using System.Reflection;
using MelvoVio.ShopEdge.OM;

namespace MelvoVio.ShopEdge.UI
{
	/// <summary>
	/// Summary description for Updater.
	/// </summary>
	public class Updater
	{
		/// <summary>
		/// Fixed file names in the executing assembly's directory. The version file written here
		/// holds "app,config" as two integers.
		/// </summary>
		private string configSettingsFile = "Config.xml";
		private string versionSettingsFile = "Version.txt";
		private string applicationPath = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location);

        private int newAppVersion;
		private int newConfigVersion;		
		private int currentConfigVersion;
		private int currentAppVersion;
		
		public Updater()
		{
		}

		/// <summary>
		/// Version strings have the form "app,config", so "3,7" gives app version 3 and config
		/// version 7. Any failure, including a malformed string or a failed download, sets all four
		/// fields to 0, and then neither update is reported.
		/// </summary>
		public void Initialize()
		{	
            try
            {
                string[] currentVersion;
                string[] newVersion;

                // Get the current and new versions
                string currentVersionString = Config.GetCurrentVersion(this.applicationPath);
                currentVersion = currentVersionString.Split(new Char[] { ',' });
                currentAppVersion = Int32.Parse(currentVersion[0]);
                currentConfigVersion = Int32.Parse(currentVersion[1]);

                // When the download fails, GetLatestApplicationVersion zeroes all four fields,
                // including the current ones just parsed, and returns "0, 0". That string parses
                // to 0 and 0, because Int32.Parse accepts the leading space.
                string newVersionString = GetLatestApplicationVersion();
                newVersion = newVersionString.Split(new Char[] { ',' });
                newAppVersion = Int32.Parse(newVersion[0]);
                newConfigVersion = Int32.Parse(newVersion[1]);
            }
            catch
            {
                newAppVersion = 0;
                newConfigVersion = 0;
                currentConfigVersion = 0;
                currentAppVersion = 0;
            }
		}

        public bool NewApplicationAvailable
        {
            get
            {
                // Only a strictly higher published number counts; an equal or lower version
                // reports no update.
                if (newAppVersion > currentAppVersion)
                    return true;
                return false;
            }
        }

        public bool NewConfigAvailable
        {
            get
            {
                if (newConfigVersion > currentConfigVersion)
                    return true;
                return false;
            }
        }

        public void OnlineApplicationUpdate()
        {
            APIProvider.OpenIE(new Uri(Config.AppUpdateURL));
        }

		/// <summary>
		/// The request is sent before the try, so a network failure reaches the caller and leaves
		/// the existing config untouched. After that, the local config is deleted and replaced with
		/// the raw response. If writing it or the version file fails, the partial config file is
		/// deleted and the exception is not passed on.
		/// </summary>
		public void OnlineConfigUpdate()
		{
			// create a request to the devices...
			HttpWebRequest configSettingsRequest = (HttpWebRequest)WebRequest.Create(new Uri(Config.ConfigUpdateURL));
			configSettingsRequest.Timeout = Config.ServiceTimeout;
			HttpWebResponse configSettingsResponse = (HttpWebResponse)configSettingsRequest.GetResponse();

			XmlTextReader reader = null;
			XmlTextWriter writer = null;

			try 
			{	
				File.Delete(this.applicationPath + @"\" + this.configSettingsFile);

				reader = new XmlTextReader(configSettingsResponse.GetResponseStream()); 

				writer = new XmlTextWriter(this.applicationPath + @"\" + this.configSettingsFile, System.Text.Encoding.UTF8);
        
				writer.WriteRaw(reader.GetRemainder().ReadToEnd());
				writer.Flush();

                // Runs only after the config has been written and records the versions read by
                // Initialize. Without an earlier Initialize, it writes 0,0.
                UpdateVersionFile();
										
				//End of updating the Config File
			}
			catch
			{
				if(writer != null)
					writer.Close();
				if(reader != null)
					reader.Close();
				File.Delete(this.applicationPath + @"\" + this.configSettingsFile);
			}
			finally
			{
				if(writer != null)
					writer.Close();
				if(reader != null)
					reader.Close();
			}
		}

        /// <summary>
        /// Replaces the version file with "newApp,newConfig", for example "4,8". On failure it
        /// deletes the file and rethrows, so OnlineConfigUpdate also discards the new config.
        /// </summary>
        private void UpdateVersionFile()
        {
            StreamWriter writer = null;
            try
            {
                File.Delete(this.applicationPath + @"\" + this.versionSettingsFile);

                writer = new StreamWriter(this.applicationPath + @"\" + this.versionSettingsFile, false, System.Text.Encoding.UTF8);
                writer.Write(newAppVersion.ToString() + "," + newConfigVersion.ToString());
                writer.Flush();
                writer.Close();
            }
            catch
            {
                if (writer != null)
                    writer.Close();

                File.Delete(this.applicationPath + @"\" + this.versionSettingsFile);

                throw;
            }
            finally
            {
                if (writer != null)
                    writer.Close();
            }
        }

		private string GetLatestApplicationVersion()
		{
            try
            {
                // create a request to the devices...
                HttpWebRequest appVersionSettingsRequest = (HttpWebRequest)WebRequest.Create(Config.AppVersionCheckURL);
                // Config.ServiceTimeout limits the wait for the response, and a timeout ends up in
                // the catch below.
                appVersionSettingsRequest.Timeout = Config.ServiceTimeout;
                HttpWebResponse appVersionSettingsResponse = (HttpWebResponse)appVersionSettingsRequest.GetResponse();

                StreamReader stream = new StreamReader(appVersionSettingsResponse.GetResponseStream());
                string appVersionSettings = stream.ReadToEnd();
                stream.Close();

                return appVersionSettings;
            }
            catch
            {
                newAppVersion = 0;
                newConfigVersion = 0;
                currentConfigVersion = 0;
                currentAppVersion = 0;

                return "0, 0";
            }
        }
	}
}
