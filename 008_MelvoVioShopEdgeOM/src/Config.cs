/*
 * Process-wide settings held in static fields. Most start with built-in defaults, and ReadXML can
 * replace them from the child elements of a settings node. PageMenuSize, ShoppingCartItemCount,
 * EmailServiceURI and CurrentLocale can also be assigned directly. ProductTypeList and
 * SortFieldList read CurrentLocale when they load XML, so it should hold the intended locale
 * before products are read. GetCurrentVersion stands apart and reads a version string from a file.
 */
using System;
using System.Xml;
using System.Collections;
using System.IO;

namespace MelvoVio.ShopEdge.OM
{

	public class Config
	{
		/// <summary>
		/// Read-only and absent from the ReadXML mapping, so it always keeps this value.
		/// </summary>
		private static string applicationName = "ShopEdge";
        /// <summary>
        /// A constant, so neither ReadXML nor any caller can change it; AmazonId only returns it.
        /// </summary>
        private const string amazonId = "YOUR_ASSOCIATE_TAG";
        /// <summary>
        /// Stays -1 until a PageMenuSize setting is read or the setter is called.
        /// </summary>
        private static int pageMenuSize = -1;
        /// <summary>
        /// Only the ShoppingCartItemCount setter changes this; nothing in this class updates it.
        /// </summary>
        private static int shoppingCartItemCount = 0;
		/// <summary>
		/// Empty until an OperationErrorMessage setting supplies text.
		/// </summary>
		private static string operationErrorMessage = string.Empty;
		/// <summary>
		/// Kept when the settings omit ServiceTimeout or give a value that Convert.ToInt32 cannot
		/// parse.
		/// </summary>
		private static int serviceTimeout = 40000;
        private static string subscriptionID = string.Empty;
        private static string emailServiceURI = string.Empty;
        private static string emailTo = string.Empty;
        private static string staticHost = string.Empty;
        private static string script = string.Empty;
        private static string appUpdateURL = "http://updates.example/download.aspx?id=shopedge&amp;platform=smartphone2003";
        private static string appVersionCheckURL = "http://updates.example/checkversion.aspx?id=shopedge&platform=smartphone2003"; 
        private static string configUpdateURL = "http://updates.example/config.aspx?id=shopedge&platform=smartphone2003";
        /// <summary>
        /// Used elsewhere as an attribute name: ProductTypeList and SortFieldList keep only entries
        /// whose attribute with this name equals "1".
        /// </summary>
        private static string currentLocale = "us";
        /// <summary>
        /// Only the name is exposed; nothing here opens the file.
        /// </summary>
        private static string preferenceFileName = "Preferences.xml";


        public static string ApplicationName
        {
            get
            {
                return applicationName;
            }
        }

        public static int ShoppingCartItemCount
        {
            get
            {
                return Config.shoppingCartItemCount;
            }
            set
            {
                Config.shoppingCartItemCount = value;
            }
        }

        public static int PageMenuSize
        {
            get
            {
                return pageMenuSize;
            }
            set
            {
                pageMenuSize = value;
            }
        }

        public static string SubscriptionID
        {
            get
            {
                return subscriptionID;
            }
        }

        public static string AmazonId
        {
            get
            {
                return amazonId;
            }
        }

        public static int ServiceTimeout
        {
            get
            {
                return serviceTimeout;
            }
        }

        public static string OperationErrorMessage
        {
            get
            {
                return Config.operationErrorMessage;
            }
        }

        public static string EmailServiceURI
        {
            get
            {
                return emailServiceURI;
            }
            set
            {
                emailServiceURI = value;
            }
        }

        public static string EmailTo
        {
            get
            {
                return emailTo;
            }
        }

        public static string StaticHost
        {
            get
            {
                return staticHost;
            }
        }

        public static string Script
        {
            get
            {
                return script;
            }
        }

        public static string AppUpdateURL
        {
            get
            {
                return appUpdateURL;
            }
        }

        public static string AppVersionCheckURL
        {
            get
            {
                return Config.appVersionCheckURL;
            }
        }

        public static string ConfigUpdateURL
        {
            get
            {
                return Config.configUpdateURL;
            }
        }

        public static string CurrentLocale
        {
            get
            {
                return currentLocale;
            }
            set
            {
                currentLocale = value;
            }
        }

        public static string PreferenceFileName
        {
            get
            {
                return preferenceFileName;
            }
        }

        /// <summary>
        /// Name-to-case lookup for ReadXML, built on the first call and reused afterwards.
        /// </summary>
        static Hashtable configPropMapping = null;
        public static void ReadXML(XmlNode settingsNode)
        {
            if (configPropMapping == null) {
                configPropMapping = new Hashtable(22, .5f);
                configPropMapping.Add("PageMenuSize", 0);
                configPropMapping.Add("SubscriptionID", 1);
                configPropMapping.Add("OperationErrorMessage", 2);
                configPropMapping.Add("ServiceTimeout", 3);
                configPropMapping.Add("EmailServiceURI", 4);
                configPropMapping.Add("EmailTo", 5);
                configPropMapping.Add("StaticHost", 6);
                configPropMapping.Add("Script", 7);
                configPropMapping.Add("AppUpdateURL", 8);
                configPropMapping.Add("AppVersionCheckURL", 9);
                configPropMapping.Add("ConfigUpdateURL", 10);
            }
            
            string name, val;
            // Non-element children such as comments and whitespace are skipped. If a name appears
            // twice, the later element wins, because each assignment overwrites the earlier one.
            foreach (XmlNode node in settingsNode.ChildNodes)
            {
                if (node is XmlElement)
                {
                    // Each element must carry both name and value attributes; a missing one makes
                    // the indexer return null, and the Value access throws outside the try below.
                    name = node.Attributes["name"].Value;
                    val = "" + node.Attributes["value"].Value;
                    try {
                        // A name absent from the table gives null, which is replaced by -1 and
                        // matches no case, so unknown settings are ignored. For
                        // name="ServiceTimeout" value="30000" the lookup gives 3 and
                        // serviceTimeout becomes 30000.
                        switch ((int)(configPropMapping[name] ?? -1)) {
                        // A non-numeric value such as "abc" throws FormatException; the catch
                        // below keeps the old value and the loop moves on to the next element.
                        case 0: pageMenuSize = Convert.ToInt32(val); break;
                        case 1: subscriptionID = val; break;
                        case 2: operationErrorMessage = val; break;
                        case 3: serviceTimeout = Convert.ToInt32(val); break;
                        case 4: emailServiceURI = val; break;
                        case 5: emailTo = val; break;
                        case 6: staticHost = val; break;
                        case 7: script = val; break;
                        case 8: appUpdateURL = val; break;
                        case 9: appVersionCheckURL = val; break;
                        case 10: configUpdateURL = val; break;
                        }
                    } catch (FormatException) {}
                }
            }
        }

        /// <summary>
        /// Reads Version.txt under the application folder. Any failure, such as a missing file,
        /// yields "0,0" instead of throwing.
        /// </summary>
        public static string GetCurrentVersion(string applicationPath)
        {
            try
            {
                StreamReader version = new StreamReader(applicationPath + "\\Version.txt");
                // The file text is returned unchanged, including any trailing newline.
                string versionNumber = version.ReadToEnd();
                version.Close();
                return versionNumber;
            }
            catch
            {
                return "0,0";
            }
        }
    }
}
