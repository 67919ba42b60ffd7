/*
 * Prepares the application's XML settings at startup and keeps user preferences in step with an
 * XML file. The constructor makes sure the config and version files exist in the application
 * directory, copying embedded resources when they are missing, so later calls can open them by
 * path. Setup then loads the whole config into Config, Products and Factoids, and
 * ApplyLocaleSettings reloads only the product types from the same file. The preference methods
 * copy values between a preference XML file and the static Preferences members. The instance
 * methods use the directory and file names stored by the constructor, while SavePreferencesToFile
 * uses the executing assembly's directory instead.
 */
using System;
using System.Xml;
using System.Text;
using System.Reflection;
using System.IO;
using System.Net;
using MelvoVio.ShopEdge.OM;

namespace MelvoVio.ShopEdge.UI
{
    public class Initializer
    {
        /// <summary>
        /// Directory and file names given to the constructor. Every path is built as directory +
        /// backslash + file name, so "C:\App" and "Config.xml" give "C:\App\Config.xml".
        /// </summary>
        private string applicationPath = String.Empty;
        private string applicationVersionFile = String.Empty;
        private string applicationConfigFile = String.Empty;


        public Initializer(string applicationPath, string applicationConfigFile, string applicationVersionFile)
        {
            this.applicationPath = applicationPath;
            this.applicationVersionFile = applicationVersionFile;
            this.applicationConfigFile = applicationConfigFile;

            //If the version or config files doesnt exist in the app directory copy them from the resource DLL
            FileInfo configFileInfo = new FileInfo(applicationPath + @"\" + applicationConfigFile);
            // Only a missing file is restored; an existing file, even an edited one, is left as it
            // is. The resource name is a fixed prefix followed by the file name, so an embedded
            // resource must be named to match the argument.
            if (!configFileInfo.Exists)
            {
                XmlTextReader xReader = new XmlTextReader(Assembly.GetExecutingAssembly().GetManifestResourceStream("ShopEdge.Resources.Amazon." + applicationConfigFile));
                XmlTextWriter tWriter = new XmlTextWriter(applicationPath + @"\" + applicationConfigFile, Encoding.UTF8);
                // Nothing has been read from the resource yet, so GetRemainder yields the whole
                // stream, which is written out as raw text without being parsed or reformatted.
                tWriter.WriteRaw(xReader.GetRemainder().ReadToEnd());
                tWriter.Flush();
                tWriter.Close();
                xReader.Close();
            }

            FileInfo versionFileInfo = new FileInfo(applicationPath + @"\" + applicationVersionFile);
            // Same restore step for the version file, using a separate resource prefix.
            if (!versionFileInfo.Exists)
            {
                XmlTextReader xReader = new XmlTextReader(Assembly.GetExecutingAssembly().GetManifestResourceStream("ShopEdge.Resources.Version." + applicationVersionFile));
                XmlTextWriter tWriter = new XmlTextWriter(applicationPath + @"\" + applicationVersionFile, Encoding.UTF8);
                tWriter.WriteRaw(xReader.GetRemainder().ReadToEnd());
                tWriter.Flush();
                tWriter.Close();
                xReader.Close();
            }
        }

        /// <summary>
        /// Loads every known section of the config file into the static OM classes. It relies on
        /// the constructor having already ensured that the file exists.
        /// </summary>
        public void Setup()
        {
            //Parse the resource config file for different locales and set config land locale settings
            //Use this config file from the device and not the user defined one
            ParseXML(applicationPath + @"\" + applicationConfigFile);
        }

        /// <summary>
        /// Rereads the config file and passes only the productTypes element to Products.ReadXML,
        /// leaving Config and Factoids untouched. A failure in Load happens before the try and
        /// reaches the caller. An exception while reading the product types is swallowed. The
        /// finally block closes the reader in both cases, including after the early return.
        /// </summary>
        public void ApplyLocaleSettings()
        {
            //Parse the file a second time. This time around just load the locale settings
            XmlTextReader reader = new XmlTextReader(applicationPath + @"\" + applicationConfigFile);
            reader.WhitespaceHandling = WhitespaceHandling.None;

            XmlDocument doc = new XmlDocument();
            doc.Load(reader);

            try
            {
                XmlElement docElement = doc.DocumentElement;

                // Only direct children of the root are examined; the XmlElement test skips text
                // and comment nodes.
                foreach (XmlNode subNode in docElement.ChildNodes)
                {
                    if (subNode is XmlElement)
                    {
                        if (subNode.Name == "productTypes")
                            Products.ReadXML(subNode);
                    }
                }

                return;
            }
            catch (Exception)
            {
            }
            finally
            {
                doc = null;
                reader.Close();
            }
        }

        /// <summary>
        /// Fills the static Preferences members from the preference file in the application path.
        /// Each recognised element supplies its value attribute, or an empty string when that
        /// attribute is absent, and unrecognised elements are ignored. Any exception is swallowed:
        /// a missing or malformed file leaves Preferences as it was, and an exception part way
        /// through leaves later elements unread.
        /// </summary>
        public void LoadPreferencesFromFile()
        {
            XmlTextReader reader = new XmlTextReader(this.applicationPath + @"\" + Config.PreferenceFileName);
            reader.WhitespaceHandling = WhitespaceHandling.None;

            XmlDocument doc = null;
            XmlElement docElement = null;
            
            try
            {
                doc = new XmlDocument();
                doc.Load(reader);

                docElement = doc.DocumentElement;

                foreach (XmlNode subNode in docElement.ChildNodes)
                {
                    if (subNode is XmlElement)
                    {
                        if (subNode.Name.Equals("productType"))
                            Preferences.ProductTypeValue = subNode.Attributes["value"] == null ? string.Empty : subNode.Attributes["value"].Value;

                        if (subNode.Name.Equals("locale"))
                            Preferences.LocaleValue = subNode.Attributes["value"] == null ? string.Empty : subNode.Attributes["value"].Value;

                        if (subNode.Name.Equals("search"))
                        {
                            // The id attribute picks which of the three search fields gets the
                            // value, and ids other than 1, 2 or 3 are ignored. An element with no
                            // id throws here, which ends the whole loop through the catch.
                            switch (((XmlElement)subNode).Attributes["id"].Value)
                            {
                                case "1":
                                    Preferences.FirstSearchFieldValue = subNode.Attributes["value"] == null ? string.Empty : subNode.Attributes["value"].Value;
                                    break;
                                case "2":
                                    Preferences.SecondSearchFieldValue = subNode.Attributes["value"] == null ? string.Empty : subNode.Attributes["value"].Value;
                                    break;
                                case "3":
                                    Preferences.ThirdSearchFieldValue = subNode.Attributes["value"] == null ? string.Empty : subNode.Attributes["value"].Value;
                                    break;
                            }
                        }

                        if (subNode.Name.Equals("sortField"))
                            Preferences.SortFieldValue = subNode.Attributes["value"] == null ? string.Empty : subNode.Attributes["value"].Value;
                        if (subNode.Name.Equals("zipCode"))
                            Preferences.ZipCodeValue = subNode.Attributes["value"] == null ? string.Empty : subNode.Attributes["value"].Value;
                    }
                }
            }
            catch (Exception)
            {
            }
            finally
            {
                doc = null;
                docElement = null;
                reader.Close();
            }
        }

        /// <summary>
        /// Writes the current preferences back into the preference file beside the executing
        /// assembly. It edits the value attributes already present rather than building new
        /// elements, so the file must already contain every element with a value attribute. The
        /// document is saved only after the loop completes. Any exception, such as a missing file
        /// or attribute, is swallowed and nothing is written.
        /// </summary>
        public static void SavePreferencesToFile()
        {
            string appPath = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location);

            XmlDocument doc = null;
            XmlElement docElement = null;

            try
            {
                doc = new XmlDocument();
                doc.Load(appPath + @"\" + Config.PreferenceFileName);
                docElement = doc.DocumentElement;

                foreach (XmlNode subNode in docElement.ChildNodes)
                {
                    if (subNode is XmlElement)
                    {
                        // Null preference values are saved as empty strings, which matches how the
                        // loader reads a missing attribute.
                        if (subNode.Name.Equals("productType"))
                            subNode.Attributes["value"].Value = Preferences.ProductTypeValue == null ? string.Empty : Preferences.ProductTypeValue;
                        
                        // The locale comes from Config.CurrentLocale, not Preferences.LocaleValue,
                        // so the saved value is the locale in use, whatever LocaleValue holds.
                        if (subNode.Name.Equals("locale"))
                            subNode.Attributes["value"].Value = Config.CurrentLocale == null ? string.Empty : Config.CurrentLocale;
                        
                        if (subNode.Name.Equals("search"))
                        {
                            switch (((XmlElement)subNode).Attributes["id"].Value)
                            {                            
                                case "1":
                                    subNode.Attributes["value"].Value = Preferences.FirstSearchFieldValue == null ? string.Empty : Preferences.FirstSearchFieldValue;
                                    break;
                                case "2":
                                    subNode.Attributes["value"].Value = Preferences.SecondSearchFieldValue == null ? string.Empty : Preferences.SecondSearchFieldValue;
                                    break;
                                case "3":
                                    subNode.Attributes["value"].Value = Preferences.ThirdSearchFieldValue == null ? string.Empty : Preferences.ThirdSearchFieldValue;
                                    break;
                            }
                        }
                        
                        if (subNode.Name.Equals("sortField"))
                            subNode.Attributes["value"].Value = Preferences.SortFieldValue == null ? string.Empty : Preferences.SortFieldValue;

                        if (subNode.Name.Equals("zipCode"))
                            subNode.Attributes["value"].Value = Preferences.ZipCodeValue == null ? string.Empty : Preferences.ZipCodeValue;
                    }
                }

                doc.Save(appPath + @"\" + Config.PreferenceFileName);
            }
            catch (Exception)
            {
            }
            finally
            {
                doc = null;
                docElement = null;
            }            
        }

        /// <summary>
        /// Walks the root's child elements and hands each known section to its reader:
        /// configSettings to Config, productTypes to Products and facts to Factoids. Other elements
        /// are ignored. Nothing here catches exceptions, so a missing or malformed file makes Setup
        /// fail.
        /// </summary>
        private void ParseXML(string xmlFileName)
        {
            XmlTextReader reader = new XmlTextReader(xmlFileName);
            reader.WhitespaceHandling = WhitespaceHandling.None;

            XmlDocument doc = new XmlDocument();
            doc.Load(reader);

            XmlElement docElement = doc.DocumentElement;

            foreach (XmlNode subNode in docElement.ChildNodes)
            {
                if (subNode is XmlElement)
                {
                    if (subNode.Name == "configSettings")
                        Config.ReadXML(subNode);
                    else if (subNode.Name == "productTypes")
                        Products.ReadXML(subNode);
                    else if (subNode.Name == "facts")
                        Factoids.ReadXML(subNode);
                }
            }
        }

        private static string GetLatestApplicationVersion()
        {
            // create a request to the devices...
            HttpWebRequest appVersionSettingsRequest = (HttpWebRequest)WebRequest.Create(Config.AppVersionCheckURL);
            appVersionSettingsRequest.Timeout = Config.ServiceTimeout;
            HttpWebResponse appVersionSettingsResponse = (HttpWebResponse)appVersionSettingsRequest.GetResponse();

            StreamReader stream = new StreamReader(appVersionSettingsResponse.GetResponseStream());
            string appVersionSettings = stream.ReadToEnd();
            stream.Close();

            return appVersionSettings;
        }
    }
}
