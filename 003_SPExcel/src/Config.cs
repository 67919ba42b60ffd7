/*
 * Holds the application's settings in static fields with built-in defaults, exposes them through
 * static properties, and persists them to a key=value text file beside the executable. The file
 * path is the executing assembly's location with ".exe" replaced by ".ini". Load reads lines until
 * end of file, an empty line or "[END]", and assigns each recognised key to its property, using
 * the default when a value is empty or cannot be parsed. Save overwrites the file with all six
 * settings in a fixed order followed by "[END]". Both swallow IOException, so when the file is
 * missing Load leaves the current values unchanged and Save writes nothing.
 */
using System;
using System.IO;
using System.Reflection;
using System.Windows.Forms;

namespace SPExcel
{
    public class Config
    {
        private static bool headers = false;
        /// <summary>
        /// Default start folder; Load restores this same value when the initdir entry is empty.
        /// </summary>
        private static string initDir = @"\Storage";
        private static string currentLanguage = "fr";
        private static string recent1 = "";
        private static string recent2 = "";
        private static string recent3 = "";

        public static bool Headers
        {
            get
            {
                return Config.headers;
            }
            set
            {
                Config.headers = value;
            }
        }
        public static string InitDir
        {
            get
            {
                return Config.initDir;
            }
            set
            {
                Config.initDir = value;
            }
        }

        /// <summary>
        /// Splits on backslash, so the default @"\Storage" yields two elements, "" and "Storage",
        /// with the empty one coming from the leading separator.
        /// </summary>
        public static string[] InitDirs
        {
            get
            {
                return Config.initDir.Split('\\');
            }
        }

        public static string CurrentLanguage
        {
            get
            {
                return Config.currentLanguage;
            }
            set
            {
                Config.currentLanguage = value;
            }
        }
        public static string Recent1
        {
            get
            {
                return Config.recent1;
            }
            set
            {
                Config.recent1 = value;
            }
        }
        public static string Recent2
        {
            get
            {
                return Config.recent2;
            }
            set
            {
                Config.recent2 = value;
            }
        }
        public static string Recent3
        {
            get
            {
                return Config.recent3;
            }
            set
            {
                Config.recent3 = value;
            }
        }

        public static void Load()
        {
            string line;
            string param;
            string val;
            try
            {
                // Create an instance of StreamReader to read from a file.
                string path = Assembly.GetExecutingAssembly().Location;
                // Replace changes every ".exe" in the full path, for example C:\App\SPExcel.exe
                // becomes C:\App\SPExcel.ini.
                path = path.Replace(".exe", ".ini");

                System.IO.StreamReader sr = new System.IO.StreamReader(path);

                // Reading stops at end of file, at the first empty line or at the "[END]" marker
                // that Save writes, so any lines after a blank line are ignored.
                while ((line = sr.ReadLine()) != null && line.Length != 0 && line != "[END]")
                {
                    // The key is lowercased and trimmed, so "Header = True" still matches the
                    // "header" case; unknown keys fall through the switch unchanged.
                    param = line.Split('=')[0].ToLower().Trim();
                    // Only the text between the first and second '=' is kept and its case is
                    // preserved, so "recent1=a=b" yields "a".
                    val = line.Split('=')[1].Trim();
                    switch (param)
                    {
                        case "header":
                            try
                            {
                                if (val.Length > 0)
                                {
                                    // bool.Parse accepts "True" or "False" in any case, which
                                    // matches what Save writes; any other text throws and the
                                    // catch sets false.
                                    Headers = bool.Parse(val);
                                }
                                else
                                {
                                    Headers = false;
                                }
                            }
                            catch
                            {
                                Headers = false;
                            }
                            break;
                        case "initdir":
                            try
                            {
                                if (val.Length > 0)
                                {
                                    // The directory text is stored as written, with no check that
                                    // it exists.
                                    InitDir = val;
                                }
                                else
                                {
                                    InitDir = @"\Storage";
                                }
                            }
                            catch
                            {
                                InitDir = @"\Storage";
                            }
                            break;
                        case "defaultlanguage":
                            try
                            {
                                if (val.Length > 0)
                                {
                                    CurrentLanguage = val;
                                }
                                else
                                {
                                    CurrentLanguage = "fr";
                                }
                            }
                            catch
                            {
                                CurrentLanguage = "fr";
                            }
                            break;

                        // Recent entries take the value as-is, so an empty value clears the entry
                        // rather than restoring a default.
                        case "recent1":
                            try
                            {
                                Recent1 = val;
                            }
                            catch
                            {
                                Recent1 = "";
                            }
                            break;
                        case "recent2":
                            try
                            {
                                Recent2 = val;
                            }
                            catch
                            {
                                Recent2 = "";
                            }
                            break;
                        case "recent3":
                            try
                            {
                                Recent3 = val;
                            }
                            catch
                            {
                                Recent3 = "";
                            }
                            break;
                    }
                }


                // always close a file you opened
                sr.Close();
            }
            catch (IOException)
            {
                // the settings file is missing on the first run
            }

        }

        public static void Save()
        {

            try
            {
                // Create an instance of StreamWriter to write to a file.
                string path = Assembly.GetExecutingAssembly().Location;
                path = path.Replace(".exe", ".ini");

                // Passing false overwrites the whole file instead of appending to it.
                System.IO.StreamWriter sw = new System.IO.StreamWriter(path, false);

                // bool.ToString gives "True" or "False", which Load's bool.Parse reads back.
                sw.WriteLine("header=" + headers.ToString());
                sw.WriteLine("initdir=" + initDir);
                sw.WriteLine("defaultlanguage=" + currentLanguage);
                sw.WriteLine("recent1=" + recent1);
                sw.WriteLine("recent2=" + recent2);
                sw.WriteLine("recent3=" + recent3);

                // This marker ends Load's read loop, so it must stay after the settings lines.
                sw.WriteLine("[END]");


                // always close a file you opened
                sw.Close();
            }
            catch (IOException)
            {
            }

        }
    }
}
