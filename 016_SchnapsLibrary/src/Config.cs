using System;
using OpenNETCF.Security.Cryptography;
using System.Text;
using System.IO;
using System.Drawing;

namespace SchnapsLibrary
{
    /// <summary>
    /// API.
    /// </summary>
    public class Config
    {
		#region dogadjaji
		/// <summary>
		/// These are static events, so handlers stay attached for the life of the program unless
		/// they are removed.
		/// </summary>
		public static event ConfigEvent PlayerNameChanged;
		public static event ConfigEventArgs CardBackChanged;
        public static event RemoteEvent Message;
		#endregion
        
        #region Konstruktor
        /// <summary>
        /// All state is static, so every new instance reloads the file and overwrites the shared
        /// settings.
        /// </summary>
        public Config()
        {
            ReadFromFile();
        }
        #endregion

        #region publicPropertiji
        /// <summary>
        /// Read/Write.
        /// </summary>
        public static Bitmap BackgroundImage
        {
            get { return backImage; }
            set { backImage = value; }
        }

        /// <summary>
        /// Read/Write.
        /// </summary>
        public static Bitmap BackgroundRotatedImage
        {
            get { return backRotatedImage; }
            set { backRotatedImage = value; }
        }

        /// <summary>
        /// Read/Write.
        /// </summary>
        public static string DeviceID
        {
            get { return deviceID; }
            set { deviceID = value; }
        }

        /// <summary>
        /// Read Only.
        /// </summary>
        public static bool Registered
        {
            get
            {
                // An empty code returns false without hashing. Any other value, null included,
                // goes through the hash check.
                if (reg == "") return false;
                else return CheckRegCode();
            }
        }

        /// <summary>
        /// Read/Write.
        /// </summary>
        public static string UserName
        {
            get { return user; }
            set { user = value; }
        }

        /// <summary>
        /// Read/Write.
        /// </summary>
        public static string RegCode
        {
            get { return reg; }
            set { reg = value; }
        }
		
        /// <summary>
        /// Read/Write.
        /// </summary>
        public static bool CardBorder
        {
            get { return showCardBorder; }
            set { showCardBorder = value; }
        }

        /// <summary>
        /// Read/Write.
        /// </summary>
        public static Mode GameMode
        {
            get { return gameMode; }
            set { gameMode = value; }
        }

        /// <summary>
        /// Read only.
        /// </summary>
        public static string P1name
        {
            get { return p1Name; }
        }

        /// <summary>
        /// Read only.
        /// </summary>
        public static string P2name
        {
            get { return p2Name; }
        }

        /// <summary>
        /// Read only.
        /// </summary>
        public static string InPort
        {
            get { return inPort; }
        }

        /// <summary>
        /// Read only.
        /// </summary>
        public static string OutPort
        {
            get { return outPort; }
        }

        /// <summary>
        /// Read olny.
        /// </summary>
        public static string GermanSuit
        {
            get { return suit; }
        }

        /// <summary>
        /// Read only.
        /// </summary>
        public static string Path
        {
            get { return path; }
        }

        /// <summary>
        /// Read Only.
        /// </summary>
        public static string[] CardPaths
        {
            get { return arrayPath; }
        }

        /// <summary>
        /// Read/Write.
        /// </summary>
        public static string BackgroundPath
        {
            get { return back; }
            set
            {
                back =value;
            }
        }
        #endregion

        /// <summary>
        /// Puta do karata u slucaju da je inicijalni suit u konfiguracionom
        /// fajlu postavljen kao G.
        /// </summary>
        public static void CardPathsG()
        {
            // There are 20 names, five per suit in the order Herc, Kara, Pik, Tref, each with the
            // values 2, 3, 4, 10 and 11. The F set below has the same order.
            arrayPath = new string[] {"GHerc2","GHerc3","GHerc4","GHerc10","GHerc11",
                                           "GKara2","GKara3","GKara4","GKara10","GKara11",
                                           "GPik2","GPik3","GPik4","GPik10","GPik11",
                                           "GTref2","GTref3","GTref4","GTref10","GTref11"
                                       };
        }

        /// <summary>
        /// Puta do karata u slucaju da je inicijalni suit u konfiguracionom
        /// fajlu postavljen kao F.
        /// </summary>
        public static void CardPathsF()
        {
            arrayPath = new string[] {"FHerc2","FHerc3","FHerc4","FHerc10","FHerc11",
                                           "FKara2","FKara3","FKara4","FKara10","FKara11",
                                           "FPik2","FPik3","FPik4","FPik10","FPik11",
                                           "FTref2","FTref3","FTref4","FTref10","FTref11"
                                       };
        }

        /// <summary>
        /// Cita podatke u settings fajla iz foldera Program Files\\Schnaps\\Resources i sve ih zapisuje
        /// u privatnim static propertiji.
        /// </summary>
		public static void ReadFromFile()
		{
			StreamReader s = null;

			try
			{
				//OPEN THE SETTINGS FILE
				s = File.OpenText(path + "Schnaps.config");
                string conf = "";
                bool p1name = false, backg = false;

                //READING PLAYER 1 NAME
                conf = s.ReadLine();
                // A null old value means this is the first load, so no name-change event is
                // flagged.
                if (p1Name != conf)
                {
                    p1name = (p1Name == null ? false : true);
                    p1Name = conf;
                }

                //READING PLAYER 2 NAME
                conf = s.ReadLine();
                if (p2Name != conf)
                {
                    p1name = (p2Name == null ? false : true);
                    p2Name = conf;
                }

                //READING INCOMING PORT
                conf = s.ReadLine();
                inPort = conf;

                //READING OUTGOING PORT
                conf = s.ReadLine();
                outPort = conf;

                //READING GERMAN SUIT SET PROPERTIE
                conf = s.ReadLine();
                suit = conf;

                //READING CARD BACKGROUND
                conf = s.ReadLine();
                string oldBack = "";
                // On the first load the old back is null, so CardBackChanged receives null.
                if (back != conf)
                {
                    backg = true;
                    oldBack = back;
                    BackgroundPath=conf;
                }

                //READING CARD BORDER
                conf = s.ReadLine();
                // A missing line gives null, which converts to false. Any text other than "True"
                // or "False" (in any letter case) throws and lands in the catch.
                showCardBorder = Convert.ToBoolean(conf);

				//CLOSE THE SETTINGS FILE
				s.Close();

                // Events are raised only after the file is closed, so handlers can read or save
                // the settings again.
                if (p1name)
                    if (PlayerNameChanged != null)
                        PlayerNameChanged();
                if (backg)
                    if (CardBackChanged != null)
                        CardBackChanged(oldBack);
			}
			catch (Exception)
			{
				// All fields read before the failing line keep their new values, and no change
				// events are raised.
				if (s != null) s.Close();
                if (Message != null) Message("Error reading settings file!");
			}
		}

        /// <summary>
        /// Cuva podatke u settings fajlu u folderu Program Files\\Schnaps\\Resources
        /// </summary>
        public static void SaveSettings(string s)
        {
            // The second argument false overwrites the file instead of appending. The caller must
            // pass the complete contents in the order ReadFromFile expects.
            StreamWriter sw = null;
            try
            {
                sw = new StreamWriter(path + "Schnaps.config", false);
                sw.Write(s);
                sw.Close();
            }
            catch (System.Exception)
            {
                if (sw != null) sw.Close();
                if (Message != null) Message("Error writting settings file!");
            }
        }

        /// <summary>
        /// Provera kojom se odredjuje da li je registeredCode jednak onome sto hesiranjem izbaci
        /// user i device id.
        /// </summary>
        private static bool CheckRegCode()
        {
            SHA1CryptoServiceProvider hashObj = new SHA1CryptoServiceProvider();

            // An empty user name never registers. Otherwise the hash input is the user name, the
            // device ID and the fixed text, joined in that order.
            if (user == "") return false;
            byte[] up = Encoding.UTF8.GetBytes(user + deviceID + "104735FB-35CD-4955-BC1C-BAD428EBF713");
            byte[] hashValue = hashObj.ComputeHash(up);

            hashObj = null;

            // The registration code is compared as an exact, case-sensitive string, so it must
            // keep the same digits and dashes that GetNubmers produces.
            if (GetNubmers(Convert.ToBase64String(hashValue, 0, hashValue.Length)) == reg)
                return true;
            else return false;
        }

        /// <summary>
        /// Hesirirani string sa tackama i slovima na unicode nacin pretvara u string
        /// sa brojevima i crticama.
        /// </summary>
        private static string GetNubmers(string s)
        {
            // Each UTF-16 byte of the Base64 text is written out in decimal and concatenated. For
            // example, 'A' gives bytes 65 and 0, which become "650". Every sixth digit is then
            // kept.
            byte[] conv = Encoding.Unicode.GetBytes(s);
            StringBuilder s2 = new StringBuilder();
            StringBuilder rc = new StringBuilder();
            for (int i = 0; i < conv.Length; i++)
                s2.Append(conv[i]);
            string s3 = s2.ToString();
            for (int i = 0; i < s3.Length; i++)
                if (i % 6 == 0)
                    rc.Append(s3.Substring(i, 1));

            // A SHA-1 hash is 20 bytes, which is 28 Base64 characters. Each character gives 3 or 4
            // digits, so there are 84 to 112 digits and 14 to 19 kept. That is always enough for
            // the dash inserted at index 14. The result looks like "dddd-dddd-dddd-ddd...".
            rc.Insert(4, "-");
            rc.Insert(9, "-");
            rc.Insert(14, "-");

            return rc.ToString();
        }
        
        #region promenljiveKlase
        private static string back;
        private static string p1Name;
        private static string p2Name;
        private static string inPort;
        private static string outPort;
        private static string suit;
        private static bool showCardBorder;
        private static string user;
        private static string reg;
        private static string deviceID;
        private static Bitmap backImage;
        private static Bitmap backRotatedImage;

        // The device's \Program Files\Schnaps\Resources\ is the Resources folder beside the program.
        private static string path = System.IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Resources") + System.IO.Path.DirectorySeparatorChar;

        /// <summary>
        /// Cuva putanje do karata.
        /// </summary>
        private static string[] arrayPath = new string[20];

        /// <summary>
        /// Cuva informaciju o modu igranja.
        /// </summary>
        private static Mode gameMode = Mode.HvsC;
        #endregion
    }
}
