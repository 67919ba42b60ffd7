/*
 * Keeps the client's shared game state in static fields: the current party, map, fog counts,
 * units, castles, players and the message log. Other threads ask the UI thread for work through
 * Post, which queues a Msg under the lock L and then posts a window message to the login form's
 * MessageWindow; the UI side drains the queue with GetMessage. Per-account login settings and a
 * device GUID are kept in settings.xml under Path. InitGame builds or loads the game state and
 * DestroyGame writes it back. L must already hold a Mutex before Post, Flag, RState, GetMessage or
 * SetFog run, because lock on a null field throws.
 */
using System;
using System.Threading;
using System.Text;
using System.IO;
using System.Xml;
using System.Collections;
using System.Drawing;
using System.Windows.Forms;
using Sanktrum.TCP;
using Sanktrum.TransmitTypes;
using Microsoft.WindowsCE.Forms;
using WinAPI;
namespace Sanktrum.Shared
{
	/// <summary>
	/// One queued request for the UI thread: a State plus three numbers and a text. The
	/// constructor's defaults let GetMessage return a State.None message when the queue is empty.
	/// </summary>
	public class Msg
	{
		public SH.State	State;
		public uint		Param1;
		public uint		Param2;
		public uint		Param3;
		public String	Message;
		
		public Msg()
		{
			this.State = SH.State.None;
			this.Param1 = 0;
			this.Param2 = 0;
			this.Param3 = 0;
			this.Message = "";
		}
	}

	public class SH
	{
		/// <summary>
		/// InnerPost sets NetworkToAbort when a DisconnectAsterik message is posted; access goes
		/// through the locked Flag property.
		/// </summary>
		public enum Flags
		{
			NetworkRunning,
			NetworkToAbort,
			NetworkStopped
		};

		public enum RunState
		{
			None,
			Logged,
			Working,
			Ready
		};

		public enum State
		{
			None,
			Asterik,
			DisconnectAsterik,
			FakeDisconnectAsterik,
			QuitNetwork,
			Logoff,
			Logon,
			AuthSuccess,
			GamesDesc,
			Register,
			RegistrationSuccessfull,
			CloseApplication,
			JoinGame,
			PrepareClient,
			StartClient,
			JoinFailed,
			JoinInterval,
			Redraw,
			ClientStarts,
			ExitParty,
			GoldSync,
			RedrawOnlyScreen,
			CombatResult,
			FillLog,
			BuildMenu,
			CastleName,
			PrivateMessage,
			CenterMapTo,
			MinimapStart,
			MinimapEnd,
			NoAI
		};
    
	  
		/// <summary>
		/// Used only as the object of C# lock statements, so locking goes through Monitor on this
		/// object and not through the Mutex's own wait handle.
		/// </summary>
		public static Mutex    L;
		public static CTCPSession tcp;//The network session
		public static ArrayList Parties;
		public static String LastUsedUIN = "";
		public static string PartyPath = "";
		public static string PlayerNewName = "";
		public static uint UID = 0;
		public static uint UIN = 0;
		public static double Gold = 0;
		public static double Income = 0;
		public static double Upkeep = 0;
		public static int Buildings = 0;
		public static String PlayerName = "";
		public static PartyDescription Party = null;//Current game
		public static int PartiesIndex = -1;//Currently selected party in games list
		public static string Path = "";//App path
		public static CUnits Units = null;
		public static CCastles Castles = null;
		public static PlayersHolder Players = null;
		/// <summary>
		/// One byte per cell, where 0 means the cell is not known yet. MapRequest asks the server
		/// only for zero cells, and GetTerrain maps the other values to terrain.
		/// </summary>
		public static byte[,] Map = null;
		/// <summary>
		/// Per-cell counts changed by SetFog; null before InitGame and after DestroyGame.
		/// </summary>
		public static sbyte[,] Fog = null;
		public static ushort SEL_X = 0;
		public static ushort SEL_Y = 0;
		public static ArrayList Artefacts = new ArrayList();
		/// <summary>
		/// Guarded by L; InnerPost fills it and GetMessage drains it in FIFO order.
		/// </summary>
		private static Queue Messages = new Queue();
		private static XmlDocument Log = null;
		public static XmlNode LogNode;

		//count of known unit desc
		public static int BuildInfoCount = 0;
		//desc of known units
		public static string[] UnitDesc = null;

		//Ground artefacts
		public static GroundArtefacts GA = null; 

		//Personal data (messages etc.)
		public static PersonalData PD = null; 

		//Left top point for drawing area
		public static Point LT = new Point(0, 0);

		public static bool IsVote = false;

		//Device GUID
		private static String _DeviceID = null;
		/// <summary>
		/// Stays null until RestoreSettings fills it from the settings file's guid attribute or
		/// from a new CreateGuid value.
		/// </summary>
		public static String DeviceID
		{
			get { return SH._DeviceID; }
		}

		//Units download stuff
        public static CUnits.EUnitsScrollParam UnitsScrollParam = CUnits.EUnitsScrollParam.AllUnits;

		/// <summary>
		/// Turns a castle cell and its position type into the castle's centre cell. For types 1 to
		/// 9, dx is x+1, x, x-1 along each row of three, and dy is y+1 for 1-3, y for 4-6 and y-1
		/// for 7-9. For example, type 1 at (10,20) gives (11,21) and type 9 gives (9,19). Types 5
		/// and 10 return the cell itself, and any other type gives (0,0). The ushort casts wrap, so
		/// type 3 at x=0 gives dx=65535.
		/// </summary>
		public static void GetCastleCenter(byte type, ushort x, ushort y, 
										ref ushort dx, ref ushort dy)
		{
			switch(type)
			{
				case 1://up LEFT
					dx = (ushort)(x + 1); dy = (ushort)(y + 1);
					break;
				case 2:
					dx = x; dy = (ushort)(y + 1);
					break;
				case 3:
					dx = (ushort)(x - 1); dy = (ushort)(y + 1);
					break;

				case 4:
					dx = (ushort)(x + 1); dy = y;
					break;
				case 5:
					dx = x; dy = y;
					break;
				case 6:
					dx = (ushort)(x - 1); dy = y;
					break;

				case 7:
					dx = (ushort)(x + 1); dy = (ushort)(y - 1);
					break;
				case 8:
					dx = x; dy = (ushort)(y - 1);
					break;
				case 9:
					dx = (ushort)(x - 1); dy = (ushort)(y - 1);
					break;
				case 10://Fort
					dx = x; dy = y;
					break;
				default:
					dx = 0;
					dy = 0;
					break;
			}
		}

		//The way to ask for data in network thread
		private static void InnerPost(Msg m)
		{
			// The abort flag is raised before the message waits in the queue, so the network
			// thread can see it at once.
			if(m.State == State.DisconnectAsterik)
				Flag = SH.Flags.NetworkToAbort;

			lock(L)
			{
				// At most one Redraw waits in the queue. A duplicate returns here without queuing
				// and without posting a window message.
				if(m.State == State.Redraw)
					foreach(Msg x in Messages)
						if(x.State == m.State)
							return;

				Messages.Enqueue(m);
			}
			// Posted after the lock is released. Each queued Msg gets one window message, which
			// wakes the UI thread to call GetMessage.
			Microsoft.WindowsCE.Forms.Message msg = Microsoft.WindowsCE.Forms.Message.Create(
				ShGui.pLoginFrm.msgwindow.Hwnd,		// window handle: our MessageWindow.
				0x0401,						// message Id: 0x0401.
				IntPtr.Zero, 	// wParam: not used.
				IntPtr.Zero); 	// lParam: not used.
			MessageWindow.PostMessage(ref msg); 			
		}
		/// <summary>
		/// None of these overloads sets Param3, so it stays 0.
		/// </summary>
		public static void Post(State s)
		{
			Msg m = new Msg();
			m.State = s;
			
			SH.InnerPost(m);
		}

		public static void Post(State s, string str)
		{
			Msg m = new Msg();
			m.State = s;
			m.Message = str;

			SH.InnerPost(m);
		}

		public static void Post(State s, string str, uint p1)
		{
			Msg m = new Msg();
			m.State = s;
			m.Message = str;
			m.Param1 = p1;

			SH.InnerPost(m);
		}

		public static void Post(State s, string str, uint p1, uint p2)
		{
			Msg m = new Msg();
			m.State = s;
			m.Message = str;
			m.Param1 = p1;
			m.Param2 = p2;

			SH.InnerPost(m);
		}
		//Messages queue stuff - END


		//Flags for network thread
		private static Flags _Flag = Flags.NetworkStopped;
		public static Flags Flag
		{
			get { lock(L){return SH._Flag;} }
			set { lock(L){SH._Flag = value;} }
		}

		//Network state flag
		private static RunState _RState = RunState.None;
		/// <summary>
		/// InitGame moves this from Working to Ready, and DestroyGame moves it from Working to
		/// Logged.
		/// </summary>
		public static RunState RState
		{
			get { lock(L){return SH._RState;} }
			set { lock(L){SH._RState = value;} }
		}
		//Network thread DATA - END

		//Get copy of message info from queue
		public static Msg GetMessage()
		{
			// Returns a fresh Msg with State.None when nothing is queued, so a caller can read
			// messages until it sees None.
			Msg m = new Msg();
			lock(L)
			{
				if(Messages.Count > 0)
					m = (Msg)Messages.Dequeue();
				else
					m = new Msg();
			}
			return m;
		}

		//Parse recieved data into array
		//ByteArray source, TransmitType of sourceobject
		public static ArrayList ParseToArray(byte[] inbuf, ITransmitType obj)
		{
			// Integer division drops trailing bytes that don't fill a whole record. For example,
			// 25 bytes with Size 8 give 3 records and one ignored byte; a Size of 0 throws
			// DivideByZeroException. obj is reused as the parser for every record, so the list
			// gets obj.Clone() rather than obj, which the next Parse overwrites.
			int count = inbuf.Length/obj.Size;
			ArrayList ar = new ArrayList();
			
			for(int i = 0 ; i < count; i++)
			{
				byte[] buf = new byte[obj.Size];
				Array.Copy(inbuf, i*obj.Size, buf, 0, obj.Size);
				obj.Parse(buf);
				ar.Add(obj.Clone());
			}
			return ar;
		}


		//Save or load last used and settings Per UIN
		private static void InnerSaveSettings(XmlElement node)
		{
            // Writes the scroll mode and the three login fields as attributes of the per-UIN
            // element. The vote flag is keyed by party id, so party 7 is stored as "vote7".
            node.SetAttribute("mu_selected", ((int)SH.UnitsScrollParam).ToString());
			node.SetAttribute("textIP",  ShGui.pLoginFrm.textIP.Text);
			node.SetAttribute("textPass",  ShGui.pLoginFrm.textPass.Text);
			node.SetAttribute("textUIN",     ShGui.pLoginFrm.textUIN.Text);
			if(SH.Party != null)
				node.SetAttribute("vote" + SH.Party.id.ToString(), (ShGui.pDrawFrm.mu_vote.Checked)?"yes":"no");
		}

		private static void InnerRestoreSettings(XmlElement e)
		{
            // A missing mu_selected attribute comes back as "", and Convert.ToInt32 then throws
            // FormatException. That exception is caught by the general catch in RestoreSettings,
            // and the remaining fields are left as they were.
            SH.UnitsScrollParam = (CUnits.EUnitsScrollParam)Convert.ToInt32(e.GetAttribute("mu_selected"));
			ShGui.pLoginFrm.textPass.Text = e.GetAttribute("textPass");
			ShGui.pLoginFrm.textIP.Text   = e.GetAttribute("textIP");
			ShGui.pLoginFrm.textUIN.Text  = e.GetAttribute("textUIN");
			if(SH.Party != null)
				ShGui.pDrawFrm.mu_vote.Checked = (e.GetAttribute("vote" + SH.Party.id.ToString()) == "yes")?true:false;
			
			ShGui.pDrawFrm.mu_1.Checked = false;
			ShGui.pDrawFrm.mu_2.Checked = false;
			ShGui.pDrawFrm.mu_3.Checked = false;
			
            // Exactly one of the three menu items ends up checked. Any stored value other than the
            // first two is coerced to OnlyYourReadyUnits.
            switch (SH.UnitsScrollParam)
			{
                case CUnits.EUnitsScrollParam.AllUnits:
					ShGui.pDrawFrm.mu_1.Checked = true;
					break;
                case CUnits.EUnitsScrollParam.OnlyYourUnits:
					ShGui.pDrawFrm.mu_2.Checked = true;
					break;
				default:
					ShGui.pDrawFrm.mu_3.Checked = true;
                    SH.UnitsScrollParam = CUnits.EUnitsScrollParam.OnlyYourReadyUnits;
					break;
			}
		}
		/// <summary>
		/// Loads settings.xml, or starts a new "accounts" root when the load fails, and updates or
		/// adds the element for LastUsedUIN before saving.
		/// </summary>
		public static void SaveSettings()
		{
			XmlDocument doc = new XmlDocument();
			XmlNodeList sendernode;

			bool found = false;
			
			XmlElement n; 
			try
			{
				doc.Load(SH.Path + "\\settings.xml");
				n = (XmlElement)doc.FirstChild;
			}
			catch
			{
				n = doc.CreateElement("accounts");
				doc.AppendChild(n);
			}
			
			// RestoreSettings reads last_used to find which uin_ element to load.
			n.SetAttribute("last_used", SH.LastUsedUIN);
			// When no element matches, Item(0) is null, so InnerSaveSettings throws on its first
			// SetAttribute. The empty catch then leaves found false, and a new element is appended
			// below.
			sendernode = n.GetElementsByTagName("uin_" + SH.LastUsedUIN);
			try
			{
				InnerSaveSettings((XmlElement)sendernode.Item(0));
				found = true;
			}
			catch
			{ }
			if(found == false)
			{
				XmlElement uinnode = doc.CreateElement("uin_" + SH.LastUsedUIN);
				uinnode = (XmlElement)(n.AppendChild(uinnode));
				InnerSaveSettings(uinnode);
			}
			// Only XmlException is reported here; other save failures propagate to the caller.
			try
			{
				doc.Save(SH.Path + "\\settings.xml");
			}
			catch(XmlException e)
			{
				SH.Error("Read error: Line:" + e.LineNumber + " Position:" + e.LinePosition + "  " + e.Message );
			}
		}

		//Load settings and last account
		public static void RestoreSettings()
		{
			// Reads the root's last_used and guid attributes, sets the device ID once per run, and
			// then restores that account's fields through InnerRestoreSettings.
			XmlDocument doc = new XmlDocument();

			try
			{
				doc.Load(SH.Path + "\\settings.xml");
				XmlElement n = (XmlElement)doc.FirstChild;

				string last = n.GetAttribute("last_used");
                // The guid is written back to the file right away when absent, so later runs reuse
                // the same ID.
                if (SH.DeviceID == null)
                {
                    string guid = n.GetAttribute("guid");
                    if (guid == null || guid.Length == 0)
                    {
                        guid = SH.CreateGuid();
                        n.SetAttribute("guid", guid);
                        doc.Save(SH.Path + "\\settings.xml");
                    }
                    SH._DeviceID = guid;
                }

				// If the uin_ element is missing, node is null and InnerRestoreSettings throws
				// NullReferenceException. The general catch below then does nothing, because
				// DeviceID is already set.
				XmlNodeList sendernode = n.GetElementsByTagName("uin_" + last);
				XmlElement node = (XmlElement)sendernode.Item(0);
			
				SH.InnerRestoreSettings(node);
			}
			catch(XmlException e)
			{
				SH.Error("Read error: Line:" + e.LineNumber + " Position:" + e.LinePosition + "  " + e.Message );
			}
			catch
			{
                // This path is reached when the file cannot be loaded, for example when it doesn't
                // exist. It writes a file holding only an accounts root with the guid, and does so
                // only when no device ID is known yet.
                if (SH.DeviceID == null)
                {
                    SH._DeviceID = SH.CreateGuid();
                    XmlElement e = doc.CreateElement("accounts");
				    doc.AppendChild(e);
                    e.SetAttribute("guid", SH._DeviceID);
				    doc.Save(SH.Path + "\\settings.xml");
                }
			}
		}
		//Load or save last used ans settings - END

		#region MessageBox's
		public static void Error(String msg)
		{
			MessageBox.Show(msg, "Error", MessageBoxButtons.OK,
				MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1);
		}

		public static void Message(String msg)
		{
			MessageBox.Show(msg, "Attention", MessageBoxButtons.OK, 
							MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1);
		}
		#endregion

		#region FOR GUID
		/// <remarks>Device GUID</remarks>
		private static int FILE_DEVICE_HAL = 0x00000101;
		/// <remarks>Device GUID</remarks>
		private static int FILE_ANY_ACCESS = 0x00000000;
		/// <remarks>Device GUID</remarks>
		private static int METHOD_BUFFERED = 0;
		/// <remarks>Device GUID</remarks>
		private static int IOCTL_HAL_GET_DEVICEID =
			((FILE_DEVICE_HAL) << 16) |
			((FILE_ANY_ACCESS) << 14) |
			((21) << 2) |
			(METHOD_BUFFERED);

		/// <summary>
		/// Asks the kernel for the device ID buffer and returns null when the call fails. On
		/// success, it formats ten bytes at the preset offset as the first four groups of a GUID
		/// and appends each platform-ID byte as two hex digits. The offsets and the length come
		/// from the buffer itself.
		/// </summary>
		private static String GetDeviceID()
		{
			// The receive buffer is of arbitrary size
			byte[] receiveBuffer = new byte[256];
			int receiveBufferLength = receiveBuffer.Length;
			int bytesReturned = 0;

			// Call the DeviceIOControl API
			bool fSuccess = API.KernelIoControl(
				IOCTL_HAL_GET_DEVICEID,	// Control Code
				IntPtr.Zero,				// not used
				0,	// not used
				receiveBuffer,		// Receive buffer
				receiveBufferLength,// Receive buffer length
				ref bytesReturned);	// Number of bytes returned

			// Failure?
			if (!fSuccess)
				return null;

			// Extract the device id information from the returned byte buffer.  The returned buffer
			// contains a structure for determining where the other information is located:
			//typedef struct {
			//  DWORD dwPresetIDOffset;
			//  DWORD dwPresetIDBytes
			//  DWORD dwPlatformIDOffset;
			//  DWORD dwPlatformIDBytes;
			//};

			// Extract all of the working info from the returned structure
			int dwPresetIDOffset   = BitConverter.ToInt32(receiveBuffer, 4);	// Preset ID Offset
			int dwPlatformIDOffset = BitConverter.ToInt32(receiveBuffer, 12);	// Platform ID offset
			int dwPlatformIDBytes  = BitConverter.ToInt32(receiveBuffer, 16);	// Platform ID bytes

			// Use a string builder to construct the id string
			StringBuilder sb = new StringBuilder();

			// Fill in dwPreset from dwPresetIDOffset.  It is formatted as a GUID.
			sb.Append(String.Format(
				"{0:X8}-{1:X4}-{2:X4}-{3:X4}-", // GUID format
				BitConverter.ToInt32(receiveBuffer, dwPresetIDOffset),
				BitConverter.ToInt16(receiveBuffer, dwPresetIDOffset + 4),
				BitConverter.ToInt16(receiveBuffer, dwPresetIDOffset + 6),
				BitConverter.ToInt16(receiveBuffer, dwPresetIDOffset + 8)));

			// Fill in dwPlatformID from dwPlatformIDOffset
			for (int i = dwPlatformIDOffset; i < dwPlatformIDOffset+dwPlatformIDBytes; i++)
				sb.Append(String.Format("{0:X2}", receiveBuffer[i]));

			return sb.ToString();
		}

        /// <summary>
        /// Builds a GUID string from the current UTC file time, Environment.TickCount, and random
        /// bytes seeded from that time. RestoreSettings stores the result in the guid attribute so
        /// it persists across runs.
        /// </summary>
        private static String CreateGuid()
        {
            DateTime currentdate = DateTime.Now;
            currentdate = currentdate.ToUniversalTime();

			long ymd = currentdate.ToFileTime();
			uint currentTimeLo1=(uint)(ymd >> 32) + 0x146BF3;
			UInt32 currentTimeLo = currentTimeLo1+1;
			int rnd = Environment.TickCount;
			byte[] StoreData = new byte[8];
			Random random = new Random((Int32)ymd);
			random.NextBytes(StoreData);

			// Overwrites bytes 2 to 5 of the eight-byte tail with the tick count, most significant
			// byte first, so only bytes 0, 1, 6 and 7 keep their random values.
			StoreData[2] = (byte)(rnd >> 24);
			StoreData[3] = (byte)(rnd >> 16);
			StoreData[4] = (byte)(rnd >> 8);
			StoreData[5] = (byte)rnd;

            Guid guid = new Guid((int)ymd, (short)currentTimeLo,
                    (short)((currentTimeLo | 0x10000000) >> 16), StoreData);

            return guid.ToString();
        }
		#endregion

		/// <summary>
		/// Chooses the request radius from the unit on the cell. An enemy unit gives 5, an own unit
		/// gives its rov, and no unit gives 0, which covers only the cell itself.
		/// </summary>
		public static Transmitter MapRequest(ushort x, ushort y)
		{
			ushort rov = 0;
			Unit u = SH.Units[x, y];
			if(u != null)
				rov = (ushort)((u.enemy != 0) ? 5: u.rov);
			return SH.MapRequest(x, y, rov);
		}

		/// <summary>
		/// Collects every unknown cell (Map value 0) in the square of side 2*rov+1 around x,y,
		/// clipped to the map. For example, x=2, rov=5 and size_x=50 cover columns 0 through 7.
		/// </summary>
		public static Transmitter MapRequest(ushort x, ushort y, ushort rov)
		{
			Transmitter t = new Transmitter();
			ushort range = rov; 

			// The ushort operands are promoted to int, so x - range can go negative and the
			// comparison clamps it to 0 instead of wrapping.
			ushort xb = (ushort)((x - range) > 0 ? (x - range) : 0);
			ushort yb = (ushort)((y - range) > 0 ? (y - range) : 0);

			ushort xe = (ushort)((x + range + 1) >= Party.size_x ? Party.size_x : (x + range + 1));
			ushort ye = (ushort)((y + range + 1) >= Party.size_y ? Party.size_y : (y + range + 1));

			for(ushort j = xb; j < xe; j++)
				for(ushort k = yb; k < ye; k++)
					if(SH.Map[j, k] == 0)
					{
						XYRequest r = new XYRequest();
						r.x = j; r.y = k;
						t.Add(r);
					}
			return t;
		}
		/// <summary>
		/// Adds delta to the fog count of every cell within range of x,y, clamped to the map; a cell
		/// with a count above zero is seen by some unit.
		/// </summary>
		public static void SetFog(int x, int y, int range, int delta)
		{
			// Calls made before InitGame or after DestroyGame are ignored because Fog is null. The
			// range is inclusive, so x=1 with range 2 covers columns 0 to 3. The sbyte cast wraps
			// past 127.
			lock(L)
			{
				if(Fog == null)
					return;
				int xe = Math.Min(x + range, Party.size_x - 1), ye = Math.Min(y + range, Party.size_y - 1);
				for(int j = Math.Max(x - range, 0); j <= xe; j++)
					for(int k = Math.Max(y - range, 0); k <= ye; k++)
						Fog[j, k] = (sbyte)(Fog[j, k] + delta);
			}
		}
		/// <summary>
		/// An empty transmitter sends nothing; otherwise tcp must already be set.
		/// </summary>
		public static void SendMapRequest(Transmitter t)
		{
			if(t.Size > 0)
			{
				CTCPCmd cmd = new CTCPCmd(TCP_CMD.CMD_MAP);
				cmd.Attach(t.ToData());
				SH.tcp.Post(cmd);
			}
		}

		//////////////////// PartyParameters

		public static void InitGame()
		{
			// Requires Party, Path and PD to be set. The map file is read, then units, castles and
			// players are loaded, then the log and settings. RestoreSettings runs after Party is
			// set because the vote key uses Party.id.
			SH.RState = RunState.Working;
			PartyPath = Path + "\\games\\" +  SH.GameFolderName(SH.Party.sz_game_name);
			SH.Map = new byte[SH.Party.size_x, SH.Party.size_y];
			SH.Fog = new sbyte[SH.Party.size_x, SH.Party.size_y];
			SH.Party.player_exists = 1;
			System.IO.Directory.CreateDirectory(PartyPath);
			
			FileStream f = null;
			try
			{
				f = new FileStream(PartyPath + "\\solnevo.map", FileMode.Open);
			}
			catch
			{}
			if(f != null)
			{
				// Skips the four-byte header that DestroyGame writes, without checking it. If the
				// file is short, ReadByte returns -1 and the remaining cells stay 0 (unknown).
				f.ReadByte(); f.ReadByte(); f.ReadByte(); f.ReadByte();
				for(int i = 0; i < Party.size_x; i++)
					for(int j = 0; j < Party.size_y; j++)
					{
						int k = f.ReadByte();
						if(k != -1) SH.Map[i, j] = (byte)k;
					}
				f.Close();
			}
			SH.Units = new CUnits(SH.Party.size_x, SH.Party.size_y);
			SH.Castles = new CCastles(SH.Party.size_x, SH.Party.size_y);
			SH.Castles.Load();
			SH.Players = new PlayersHolder();
			SH.Players.Load();
			ShGui.pMinimapFrm.Init();
			ShGui.PageIndex = 0;
			ShGui.PageItemIndex = 0;
			// Each UID has its own log file. When the file is missing or unreadable, a new "lines"
			// root is used.
			Log = new XmlDocument();
			try
			{
				Log.Load(PartyPath + "\\solnevo" + SH.UID.ToString() + ".log");
				SH.LogNode = Log.FirstChild;
			}
			catch
			{
				SH.LogNode = Log.CreateElement("lines");
				Log.AppendChild(SH.LogNode);
			}

			GA = new GroundArtefacts(Party.size_x, Party.size_y);
			PD.Load();
			SH.RestoreSettings();
			SH.RState = RunState.Ready;
		}

		//Game name as a single folder name below "games"
		private static string GameFolderName(string name)
		{
			// Replaces backslash, slash and colon with underscores so the name stays one folder. A
			// name made only of dots and spaces has its dots replaced too, so ".." becomes "__". A
			// null name makes PartyPath end at "games\\", because string concatenation treats null
			// as empty.
			if(name == null)
				return name;
			string s = name.Replace('\\', '_').Replace('/', '_').Replace(':', '_');
			if(s.Length > 0 && s.Trim('.', ' ').Length == 0)
				s = s.Replace('.', '_');
			return s;
		}

		/// <summary>
		/// Saves and clears the game state only when Party, PartyPath and Map are all set;
		/// otherwise it just returns RState to Logged.
		/// </summary>
		public static void DestroyGame()
		{
			SH.RState = RunState.Working;
			if(SH.Party != null && SH.PartyPath != null && SH.Map != null)
			{
				System.IO.Directory.CreateDirectory(SH.PartyPath);
				FileStream f = new FileStream(SH.PartyPath + "\\solnevo.map", FileMode.Create);
				byte[] b = new byte[4];
				// The header holds the first two bytes of each map dimension, which InitGame skips
				// when reading.
				Array.Copy(BitConverter.GetBytes(Party.size_x), 0, b, 0, 2);
				Array.Copy(BitConverter.GetBytes(Party.size_y), 0, b, 2, 2);
				f.Write(b, 0, 4);
				for(int i = 0; i < SH.Party.size_x; i++)
					for(int j = 0; j < SH.Party.size_y; j++)
						f.WriteByte(SH.Map[i, j]);
				f.Close();
				SH.Castles.Save();
				SH.Players.Save();

				SH.Map = null;
				SH.Fog = null;
				SH.Units = null;
				SH.Castles = null;
				SH.Players = null;
				SH.GA.Clear();
				SH.PD.Save();
				// SaveSettings has to run before Party is cleared, because the vote attribute name
				// uses Party.id.
				SH.SaveSettings();
				SH.Party = null;

				ShGui.TextHolder.Stop();
				ShGui.pDrawFrm.panelLog.Visible = false;

				// Keeps at most the newest 500 entries and drops every bad_line entry. For
				// example, with 520 children the first 20 go, plus any bad_line among the rest.
				// Removals are collected first because removing while walking the live ChildNodes
				// list would shift the indexes.
				XmlNodeList nl = SH.LogNode.ChildNodes;
				Queue z = new Queue();
				int n = 0;
				if(nl.Count > 500)
					n = nl.Count - 500;
				for(int i = 0; i < nl.Count; i++)
				{
					XmlElement xe = (XmlElement)nl[i];
					if(n > 0 || xe.Name == "bad_line")
						z.Enqueue(xe);
					n--;
				}
				for(;z.Count > 0;)
					LogNode.RemoveChild((XmlElement)z.Dequeue());

				Log.Save(SH.PartyPath + "\\solnevo" + SH.UID.ToString() + ".log");
				GC.Collect();
			}
			SH.RState = RunState.Logged;
		}

		/// <summary>
		/// Places the selected cell near the top-left of a view 10 cells wide and 13 tall, clamped
		/// to the map. For example, x=48 on a 50-wide map gives LT.X=44, and since 44+10 is at
		/// least 50 it is pulled back to 40.
		/// </summary>
		public static void CenterTo(ushort x, ushort y)
		{
			SH.SEL_X = x; SH.SEL_Y = y;
			SH.LT.X = x - 4; SH.LT.Y = y - 5;
			if(SH.LT.X < 0) SH.LT.X = 0;
			if(SH.LT.Y < 0) SH.LT.Y = 0;
			if(SH.LT.X + 10 >= SH.Party.size_x) SH.LT.X = SH.Party.size_x - 10;
			if(SH.LT.Y + 13 >= SH.Party.size_y) SH.LT.Y = SH.Party.size_y - 13;
		}

		public static void PlaySound(String file)
		{
			API.PlaySound(SH.Path + "\\cache\\" + file, IntPtr.Zero, 1);
		}

		/// <summary>
		/// A castle on the cell takes precedence over the map byte. Map value 0 (not yet known) and
		/// values above 192 give Unknown, while 90 counts as Plains even though it sits between the
		/// two water ranges.
		/// </summary>
		public static Terrain GetTerrain(ushort x, ushort y)
		{
			Castle c = SH.Castles[x, y];
			if(c != null)
				return (c.type != 10)? Terrain.Castle : Terrain.Fort;

			byte b = SH.Map[x, y];
			if(b > 0 && b <= 32)
				return Terrain.Plains;
			if(b >= 33 && b <= 64)
				return Terrain.Mountains;
			if(b >= 65 && b <= 89)
				return Terrain.Water;
			if(b == 90)
				return Terrain.Plains;
			if(b >= 91 && b <= 95)
				return Terrain.Water;
			if(b >= 96 && b <= 127)
				return Terrain.Hills;
			if(b >= 128 && b <= 160)
				return Terrain.Rough;
			if(b >= 161 && b <= 192)
				return Terrain.Forest;
			return Terrain.Unknown;
		}

		/// <summary>
		/// Shows the text on screen only; it is logged as a bad_line, which DestroyGame removes
		/// before saving.
		/// </summary>
		public static void Output(string msg)
		{
			SH.Output(MessageType.MSG_NOTICE, msg, DateTime.Now, 0, 0, 0, true, false);
		}

		public static void Output(MessageType msgtype, string msg, DateTime dt, 
                    ushort x, ushort y, uint id, bool to_screen, bool to_log)
		{
			// to_log chooses between "line" and "bad_line" elements. Before InitGame, Log is null,
			// so CreateElement throws and the catch drops the entry while the screen text still
			// appears.
			string stime = dt.ToString("[dd/MM HH:mm]");
			if(to_screen)
				ShGui.TextHolder.AddW(msg);
			XmlElement l;
			try
			{
				if(to_log)
					l = Log.CreateElement("line");
				else
					l = Log.CreateElement("bad_line");

				l.SetAttribute("type", msgtype.ToString());
				l.SetAttribute("msg",  msg);
				l.SetAttribute("dt",   stime);
				l.SetAttribute("x",    x.ToString());
				l.SetAttribute("y",    y.ToString());
                l.SetAttribute("id",   id.ToString());

				SH.LogNode.AppendChild(l);
			}
			catch
			{
				l = null;
			}

			// Refreshes the log panel through the queue only when it is open.
			if(ShGui.pDrawFrm.btnMsg.Down)
				SH.Post(State.FillLog);
		}

		public static DateTime Time_T2DateTime(uint time_t)
		{
			// Converts Unix seconds to FILETIME ticks: each second is 10,000,000 ticks of 100 ns,
			// and the constant is the offset between the two epochs.
			long filetime = (10000000L * time_t) + 116444736000000000L;
			return DateTime.FromFileTimeUtc(filetime);
		}


		/// <summary>
		/// Each name ends with a space, so callers can append text directly.
		/// </summary>
		public static string GetUnitString(byte type)
		{
			switch(type)
			{
				case 0: return "Peasant ";
				case 1: return "Spearmen ";
				case 2: return "Archer ";
				case 3: return "Light cavalry ";
				case 4: return "Heavy cavalry ";
				case 5: return "Catapult ";
				case 6: return "Swordsmen ";
				case 7: return "Crusader ";
				case 8: return "Assasin ";
				case 9: return "Arbalester ";
				case 10: return "Heavy spearmen ";
				case 11: return "Horse arbalester ";
				case 12: return "Scout ";
				case 13: return "Medics ";
				case 14: return "Saboteur ";
				case 15: return "Sapper ";
				case 16: return "Trap ";
				default: return "Unknown_Unit ";
			}
		}
		
		public static string GetTerrainString(Terrain t)
		{
			switch(t)
			{
				case Terrain.Plains: return "Plains";
				case Terrain.Mountains: return "Mountains";
				case Terrain.Water: return "Water";
				case Terrain.Hills: return "Hills";
				case Terrain.Rough: return "Rough";
				case Terrain.Forest: return "Forest";
				case Terrain.Castle: return "Castle";
				case Terrain.Fort: return "Fort";
				default: return "Unknown";
			}
		}
	}
}
