/*
 * Holds the application settings in memory, each with a default set on its field and plain get/set
 * access. The path properties are derived from DataPath at read time, so changing DataPath also
 * moves the data file, the Data folder and the Media folder. LoadConfigFromFile returns a new
 * instance carrying only the field defaults.
 */
using System.IO; 
using System.Reflection;
namespace SmartRss
{
	public class SmartRssConfig
	{
		/// <summary>
		/// Every new instance, including one from LoadConfigFromFile, starts with these initializer
		/// values. No setter below checks ranges or nulls; values are stored as given.
		/// </summary>
		private int _maxItemsPerChannel = 5;
		/// <summary>
		/// This stays null until set, and DataPath then falls back to the program's folder.
		/// </summary>
		private string _dataPath;
        private string _dataFileName;
        private int _maxDownloadJob = 2;
        private string _lastImportPath;
        private string _lang = "en";
        private bool _wrapText = true;
        /// <summary>
        /// The fields from here on are protected, so a subclass can read or change them without
        /// going through the setters.
        /// </summary>
        protected int _lowSpaceWarningLevel = 3;
        protected bool _autoDownloadPoadcasts = false;
        protected bool _resumeDownloadOnStartup = true;
        protected bool _usePlayer = false;
        protected string _playerName = "";
        protected bool _sendAlert = true;
        protected string _lastVersionCheckDate = "1/1/1";
        protected bool _categoryView = true;
        protected bool _useSchedule = false;
        protected int _scheduleHour = 1;
        protected int _scheduleMinute = 15;
        protected bool _startApp = false;
        protected string _startAppTime = "2005/07/24 04:00:00 GMT";
        protected int _startAppTriggerHandle = 0;
        protected bool _showImages = true;
        protected bool _preFetchImages = false;
        /// <summary>
        /// These two have no initializer and stay null until set.
        /// </summary>
        protected string _bloglinesUsername;
        protected string _bloglinesPwd;
        protected int _fontSize = 10;
        protected int _reTryCount = 10;
        protected int _reTryWait = 60;
        protected int _todayInterval = 15;

		public SmartRssConfig()
		{
		}

		public int MaxItemsPerChannel {
			get {
				return _maxItemsPerChannel;
			}
			set {
				_maxItemsPerChannel = value;
			}
		}
		public string DataPath {
			get {
				if(_dataPath == null) {
					// Uses the folder of the first module of the running assembly, recomputed on
					// every read while _dataPath is null.
					return Path.GetDirectoryName(Assembly.GetExecutingAssembly().GetModules()[0].FullyQualifiedName);
				} else
					return _dataPath;
			}
			set {
				// Setting null restores the assembly-folder fallback.
				_dataPath = value;
			}
		}
        public string DataFileName {
            get {
                if(_dataFileName == null) {
                    // The default name is returned whenever the field is null, so setting
                    // DataFileName to null restores it.
                    return @"SmartRss.xml";
                } else
                    return _dataFileName;
            }
            set {
                _dataFileName = value;
            }
        }
        public string DataFilePathAndName {
            get {
                // The parts are joined with a backslash: a DataPath of base and the default name
                // give base\SmartRss.xml.
                return DataPath + "\\" + DataFileName;
            }
        }
        public string SubDataPath {
            get {
				// The folder for channel files, for example base\Data; SmartRssFile writes its
				// .chn files here.
				return DataPath+ "\\Data";
            }
        }
        public string LastImportPath {
            get {
                // Falls back to the _dataPath field, not the DataPath property, so it returns null
                // when neither path has been set.
                if(_lastImportPath == null)
                    return _dataPath;
                else
                    return _lastImportPath;
			}
			set {
                _lastImportPath = value;
			} 
		}

        public int MaxDownloadJob { 
            get {
                return _maxDownloadJob;
            }
            set {
                _maxDownloadJob = value;
            }
        }
        public string Lang {
            get {
                return _lang;
            }
            set {
                _lang = value;
            }
        }
        public bool WrapText {
            get {
                return _wrapText;
            }
            set {
                _wrapText = value;
            }
        }
        public int LowSpaceWarningLevel {
            get {
                return _lowSpaceWarningLevel;
            }
            set {
                _lowSpaceWarningLevel = value;
            }
        }
        public bool AutoDownloadPoadcasts {
            get {
                return _autoDownloadPoadcasts;
            }
            set {
                _autoDownloadPoadcasts = value;
            }
        }

        public bool ResumeDownloadOnStartup {
            get {
                return _resumeDownloadOnStartup;
            }
            set {
                _resumeDownloadOnStartup = value;
            }
        }
        public bool UsePlayer {
            get {
                return _usePlayer;
            }
            set {
                _usePlayer = value;
            }
        }
		
        public string PlayerName {
            get {
                return _playerName;
            }
            set {
                _playerName = value;
            }
        }
		
        public bool SendAlert {
            get {
                return _sendAlert;
            }
            set {
                _sendAlert = value;
            }
        }
        public string LastVersionCheckDate {
            get {
                return _lastVersionCheckDate;
            }
            set {
                _lastVersionCheckDate = value;
            }
        }
        public bool CategoryView {
            get {
                return _categoryView;
            }
            set {
                _categoryView = value;
            }
        }
        public bool UseSchedule {
            get {
                return _useSchedule;
            }
            set {
                _useSchedule = value;
            }
        }
        public int ScheduleHour {
            get {
                return _scheduleHour;
            }
            set {
                _scheduleHour = value;
            }
        }
        public int ScheduleMinute {
            get {
                return _scheduleMinute;
            }
            set {
                _scheduleMinute = value;
            }
        }
        public bool StartApp {
            get {
                return _startApp;
            }
            set {
                _startApp = value;
            }
        }
		
        public string StartAppTime {
            get {
                return _startAppTime;
            }
            set {
                _startAppTime = value;
            }
        }
        public int StartAppTriggerHandle {
            get {
                return _startAppTriggerHandle;
            }
            set {
                _startAppTriggerHandle = value;
            }
        }
        public bool ShowImages {
            get {
                return _showImages;
            }
            set {
                _showImages = value;
            }
        }
        public bool PreFetchImages {
            get {
                return _preFetchImages;
            }
            set {
                _preFetchImages = value;
            }
        }
        public string BloglinesUsername {
            get {
                return _bloglinesUsername;
            }
            set {
                _bloglinesUsername = value;
            }
        }

        public string BloglinesPwd {
            get {
                return _bloglinesPwd;
            }
            set {
                _bloglinesPwd = value;
            }
        }
        public int FontSize {
            get {
                return _fontSize;
            }
            set {
                _fontSize = value;
            }
        }
        public int ReTryCount {
            get {
                return _reTryCount;
            }
            set {
                _reTryCount = value;
            }

        }
        public int ReTryWait {
            get {
                return _reTryWait;
            }
            set {
                _reTryWait = value;
            }
        }
        public int TodayInterval {
            get {
                return _todayInterval;
            }
            set {
                _todayInterval = value;
            }
        }
		public string PodcastDataPath {
			get {
			    // The podcast media folder, for example base\Media.
			    return DataPath+"\\Media";
			}
		}
		public void SaveConfigToFile(){
		}
		public static SmartRssConfig LoadConfigFromFile(){
				// Builds a fresh instance on each call, so every setting comes back at its field
				// default.
				SmartRssConfig ret = new SmartRssConfig();
				return ret;
		}


    }
}
