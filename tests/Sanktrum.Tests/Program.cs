// Drives the Sanktrum client as its Main joins it: Main runs on its own UI thread, the game server
// stand-in (server.py) runs on a free loopback address at the client's fixed port 8887, handlers run
// on the UI thread, and message boxes are answered (and their texts kept) instead of blocking.
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Reflection;
using System.Text;
using System.Threading;
using System.Windows.Forms;
using Sanktrum;
using Sanktrum.Shared;
using Sanktrum.TCP;
using Sanktrum.TransmitTypes;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace Sanktrum.Tests
{
	public class Server : IDisposable
	{
		public readonly string Host;
		public readonly Process Proc;
		readonly StringBuilder log = new StringBuilder();

		public Server()
		{
			Host = FreeHost();
			string dir = Path.GetDirectoryName(typeof(Server).Assembly.Location);
			ProcessStartInfo si = new ProcessStartInfo("python3", "\"" + Path.Combine(dir, "server.py") + "\" --host " + Host + " --port 8887");
			si.UseShellExecute = false;
			si.RedirectStandardOutput = true;
			si.RedirectStandardError = true;
			Proc = Process.Start(si);
			AppDomain.CurrentDomain.ProcessExit += delegate { Dispose(); };
			Proc.OutputDataReceived += delegate(object s, DataReceivedEventArgs e) { lock (log) log.AppendLine(e.Data); };
			Proc.BeginOutputReadLine();
			Program.WaitFor(() => Log.Contains("stand-in on"));
		}

		public string Log { get { lock (log) return log.ToString(); } }

		/// <summary>A loopback address whose port 8887 is free (the client's port is fixed).</summary>
		public static string FreeHost()
		{
			Random r = new Random();
			for (int i = 0; ; i++)
			{
				string host = "127.0.0." + r.Next(10, 250);
				try
				{
					TcpListener l = new TcpListener(IPAddress.Parse(host), 8887);
					l.Start();
					l.Stop();
					return host;
				}
				catch (SocketException) { if (i > 50) throw; }
			}
		}

		public void Signal(string sig)
		{
			Process.Start("kill", "-" + sig + " " + Proc.Id).WaitForExit();
		}

		public void Dispose()
		{
			try { Proc.Kill(); } catch { }
		}
	}

	/// <summary>Every test shares the one program; it is closed at the end, before the runner unloads.</summary>
	[CollectionDefinition("program")]
	public class ProgramCollection : ICollectionFixture<ProgramEnd> { }

	public class ProgramEnd : IDisposable
	{
		public void Dispose() { Program.Stop(); }
	}

	public static class Program
	{
		static Thread ui;
		static Server server;
		public static readonly List<string> Boxes = new List<string>();
		public static DialogResult Answer = DialogResult.Yes;

		public static Server Srv { get { Start(); return server; } }

		/// <summary>Starts the stand-in and the program's Main (once; again after the program closed).</summary>
		public static void Start()
		{
			if (server == null)
				server = new Server();
			if (ui != null && ui.IsAlive)
				return;
			if (ui != null)
				// The closed program's last posts never reached a window: drop them, or every later post lags by one.
				while (SH.GetMessage().State != SH.State.None) { }
			loginFrm closed = ShGui.pLoginFrm;
			ui = new Thread(delegate()
			{
				typeof(loginFrm).GetMethod("Main", BindingFlags.NonPublic | BindingFlags.Static).Invoke(null, null);
			});
			ui.IsBackground = true;
			ui.Start();
			WaitFor(() => ShGui.pLoginFrm != null && ShGui.pLoginFrm != closed && ShGui.pLoginFrm.IsHandleCreated && SH.tcp != null, false);
			Ui(delegate
			{
				System.Windows.Forms.Timer t = new System.Windows.Forms.Timer();
				t.Interval = 100;
				t.Tick += delegate { AnswerBoxes(); };
				t.Start();
			});
		}

		/// <summary>Closes the program as its Close button does, its screens disposed first, and stops the stand-in.</summary>
		public static void Stop()
		{
			if (Running)
			{
				Offline();
				Ui(delegate
				{
					AnswerBoxes();
					foreach (Form f in new Form[] { ShGui.pDrawFrm, ShGui.pBuildFrm, ShGui.pMinimapFrm })
						f.Dispose();
				});
				Click(ShGui.pLoginFrm, "closeBtn_Click");
				WaitFor(() => !Running);
			}
			if (server != null)
				server.Dispose();
		}

		public static bool Running { get { return ui != null && ui.IsAlive; } }

		static readonly List<Form> answered = new List<Form>();

		static void AnswerBoxes()
		{
			// A box's form outlives MessageBox.Show; disposed here so no finalizer meets it after GDI+ is gone.
			foreach (Form f in answered.ToArray())
				if (!f.Visible) { f.Dispose(); answered.Remove(f); }
			foreach (Form f in new List<Form>(EnumForms()))
			{
				if (f.GetType().Name != "MessageBoxForm" || !f.Visible)
					continue;
				StringBuilder text = new StringBuilder();
				foreach (FieldInfo fi in f.GetType().GetFields(BindingFlags.NonPublic | BindingFlags.Instance))
					if (fi.FieldType == typeof(string))
						text.Append(fi.GetValue(f)).Append('|');
				lock (Boxes) Boxes.Add(text.ToString());
				f.DialogResult = Answer;
				answered.Add(f);
			}
		}

		static IEnumerable<Form> EnumForms()
		{
			foreach (Form f in Application.OpenForms)
				yield return f;
		}

		public static string BoxText { get { lock (Boxes) return string.Join("\n", Boxes.ToArray()); } }

		public static void Ui(MethodInvoker a)
		{
			ShGui.pLoginFrm.Invoke(a);
		}

		public static T Ui<T>(Func<T> f)
		{
			T r = default(T);
			Ui(delegate { r = f(); });
			return r;
		}

		public static void WaitFor(Func<bool> cond, bool onUi = false, int ms = 15000)
		{
			Stopwatch sw = Stopwatch.StartNew();
			while (!(onUi ? Ui(cond) : cond()))
			{
				if (sw.ElapsedMilliseconds > ms)
					throw new TimeoutException("condition not met; flag " + SH.Flag + ", run state " + SH.RState + ", party " + (SH.Party != null) + ", tcp " + (SH.tcp == null ? "" : SH.tcp.State.ToString()) + "; boxes: " + BoxText + "\nserver: " + (server == null ? "" : server.Log));
				Thread.Sleep(50);
			}
		}

		public static void WaitUi(Func<bool> cond) { WaitFor(cond, true); }

		public static object Field(object o, string name)
		{
			return o.GetType().GetField(name, BindingFlags.NonPublic | BindingFlags.Public | BindingFlags.Instance).GetValue(o);
		}

		/// <summary>Calls a form's event handler on the UI thread, as a click on it does.</summary>
		public static void Click(object target, string handler, object sender = null)
		{
			Ui(delegate
			{
				MethodInfo m = target.GetType().GetMethod(handler, BindingFlags.NonPublic | BindingFlags.Public | BindingFlags.Instance);
				Type at = m.GetParameters()[1].ParameterType;
				object args = at == typeof(MouseEventArgs) ? new MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0) : (object)EventArgs.Empty;
				m.Invoke(target, new object[] { sender, args });
			});
		}

		/// <summary>A tap on map cell x,y of the map screen.</summary>
		public static void Tap(int x, int y)
		{
			Ui(delegate
			{
				MethodInfo m = typeof(drawFrm).GetMethod("drawFrm_MouseDown", BindingFlags.NonPublic | BindingFlags.Instance);
				m.Invoke(ShGui.pDrawFrm, new object[] { null, new MouseEventArgs(MouseButtons.Left, 1, (x - SH.LT.X) * 24 + 12, (y - SH.LT.Y) * 24 + 12, 0) });
			});
		}

		public static void ClearBoxes() { lock (Boxes) Boxes.Clear(); }

		public static void Offline()
		{
			Start();
			if (Ui(() => SH.tcp.State == CTCPSession.TCP_STATE.Online))
				Click(ShGui.pLoginFrm, "btnConnect_Click");
			// Also waits for the network thread's own last QuitNetwork, which would end the next session.
			WaitUi(() => SH.Flag == SH.Flags.NetworkStopped && SH.tcp.State != CTCPSession.TCP_STATE.Online && SH.RState == SH.RunState.Logged
				&& !ShGui.pDrawFrm.Visible && !(Field(ShGui.pLoginFrm, "th") is Thread t && t.IsAlive)
				&& ((System.Collections.Queue)typeof(SH).GetField("Messages", BindingFlags.NonPublic | BindingFlags.Static).GetValue(null)).Count == 0
				// and for every message box to be answered and gone: a box still open is a nested loop that Close would end instead of the program's.
				&& answered.Count == 0 && !new List<Form>(EnumForms()).Exists(f => f.GetType().Name == "MessageBoxForm"));
		}

		/// <summary>Types the login fields and presses Connect.</summary>
		public static void Connect(string host, string uin, string password)
		{
			Offline();
			Ui(delegate
			{
				ShGui.pLoginFrm.textIP.Text = host;
				ShGui.pLoginFrm.textUIN.Text = uin;
				ShGui.pLoginFrm.textPass.Text = password;
			});
			ClearBoxes();
			Click(ShGui.pLoginFrm, "btnConnect_Click");
		}

		/// <summary>Logged in as 1001 and joined to the stand-in's party, the wait panel gone.</summary>
		public static void InGame()
		{
			Start();
			if (Ui(() => SH.RState == SH.RunState.Ready && ShGui.pDrawFrm.Visible && !ShGui.pDrawFrm.panelWait.Visible))
				return;
			Connect(server.Host, "1001", "alpha");
			WaitUi(() => SH.Parties.Count > 0 && ShGui.pLoginFrm.btnJoin.Enabled);
			Click(ShGui.pLoginFrm, "btnJoin_Click");
			WaitUi(() => SH.RState == SH.RunState.Ready && !ShGui.pDrawFrm.panelWait.Visible && OwnUnits().Count > 0);
		}

		/// <summary>Surrenders and joins again: a new player with its castle, two units and an artefact.</summary>
		public static void FreshPlayer()
		{
			InGame();
			Click(ShGui.pDrawFrm, "menuItem12_Click");
			WaitUi(() => SH.Party == null && SH.Flag == SH.Flags.NetworkStopped);
			InGame();
		}

		public static List<Unit> OwnUnits()
		{
			List<Unit> l = new List<Unit>();
			if (SH.Units != null)
				foreach (Unit u in SH.Units.ulist)
					if (u.id_tbl_player == SH.UID)
						l.Add(u);
			return l;
		}
	}

	/// <summary>A second player (account 1002) talking to the stand-in through the client's CTCPSession.</summary>
	public class Peer : IDisposable
	{
		public readonly CTCPSession Tcp = new CTCPSession();
		public readonly List<string> Texts = new List<string>();
		public uint UID;

		public Peer(string host)
		{
			Tcp.Connect(host, 8887);
			AuthorizeInfo ai = new AuthorizeInfo();
			ai.id = 1002;
			ai.sz_password = "beta";
			ai.sz_id_ide = "peer";
			CTCPCmd c = new CTCPCmd(TCP_CMD.CMD_AUTHORIZE);
			c.Attach(ai.ToData());
			Tcp.Send(c);
			ai.id_game = 7;
			ai.sz_password = "";
			c = new CTCPCmd(TCP_CMD.CMD_LOGIN);
			c.Attach(ai.ToData());
			Tcp.Send(c);
			new Thread(Loop) { IsBackground = true }.Start();
			Program.WaitFor(() => UID != 0);
		}

		void Loop()
		{
			while (Tcp.State == CTCPSession.TCP_STATE.Online)
			{
				CTCPCmd c = Tcp.Recv();
				if (c.Cmd == TCP_CMD.SVR_LOGIN_YES_NEW || c.Cmd == TCP_CMD.SVR_LOGIN_YES_JOIN)
					UID = c.GetP(1);
				if (c.Cmd == TCP_CMD.SVR_PRIVATE_MESSAGE)
					lock (Texts) Texts.Add(c.GetP(1) + ":" + Encoding.Default.GetString(c.GetData()).Trim('\0'));
				while (Tcp.Send()) ;
			}
		}

		public string All { get { lock (Texts) return string.Join("\n", Texts.ToArray()); } }

		public void Dispose()
		{
			Tcp.Disconnect();
		}
	}

	/// <summary>A scripted server on a loopback address at port 8887: reads the client's packets, sends framed ones.</summary>
	public class FakeServer : IDisposable
	{
		public readonly string Host = Server.FreeHost();
		readonly TcpListener listener;
		NetworkStream ns;
		byte id = 1;

		public FakeServer()
		{
			listener = new TcpListener(IPAddress.Parse(Host), 8887);
			listener.Start();
		}

		public void Accept()
		{
			ns = listener.AcceptTcpClient().GetStream();
			ns.ReadTimeout = 15000;
		}

		public byte[] Read(int n)
		{
			byte[] b = new byte[n];
			for (int got = 0; got < n; )
			{
				int k = ns.Read(b, got, n - got);
				if (k == 0) throw new IOException("closed");
				got += k;
			}
			return b;
		}

		/// <summary>Reads client packets until one with this command arrives.</summary>
		public void Expect(TCP_CMD cmd)
		{
			while (true)
			{
				byte[] h = Read(3);
				if ((h[0] & 0x02) != 0)
					Read(BitConverter.ToUInt16(Read(4), 0));
				else
				{
					if ((h[0] & 0x08) != 0) Read(Read(1)[0]);
					if ((h[0] & 0x04) != 0) Read(BitConverter.ToUInt16(Read(2), 0));
				}
				if (BitConverter.ToUInt16(h, 1) == (ushort)cmd)
					return;
			}
		}

		/// <summary>Sends a packet with the next id (1, 2, 3, 0, ...) or the id given.</summary>
		public void Send(CTCPCmd c, int pid = -1)
		{
			c.PacketId = (byte)(pid >= 0 ? pid : id);
			if (pid < 0) id = (byte)((id + 1) % 4);
			byte[] raw = c.RawPacket();
			ns.Write(raw, 0, raw.Length);
		}

		public void Dispose()
		{
			if (ns != null) ns.Close();
			listener.Stop();
		}
	}
}
