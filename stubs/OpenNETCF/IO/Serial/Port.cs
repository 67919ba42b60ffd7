// Stand-in for OpenNETCF.IO.Serial.Port: a serial port "COMn:" carried over loopback TCP, port 47000 + n on
// 127.0.0.1 (env SERIAL_TCP_BASE changes 47000). A port with a DataReceived handler when Open() runs reads:
// it listens and collects what each connection sends. A port without one writes: Open() checks that the
// reader is there, and each Output is sent on a connection of its own. DataReceived is raised on the
// thread that opened the port (its SynchronizationContext), never for an empty buffer.
using System;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Text.RegularExpressions;
using System.Threading;

namespace OpenNETCF.IO.Serial
{
	public class Port : IDisposable
	{
		readonly string portName;
		readonly MemoryStream received = new MemoryStream();
		TcpListener listener;
		SynchronizationContext context;
		bool isOpen;

		public event CommEvent DataReceived;

		public Port(string portName)
		{
			this.portName = portName;
		}

		public bool IsOpen
		{
			get { return isOpen; }
		}

		int TcpPort
		{
			get
			{
				Match m = Regex.Match(portName, @"^COM(\d{1,3}):?$");
				if (!m.Success)
					throw new IOException("No such port: " + portName);
				string tcpBase = Environment.GetEnvironmentVariable("SERIAL_TCP_BASE");
				return (string.IsNullOrEmpty(tcpBase) ? 47000 : int.Parse(tcpBase)) + int.Parse(m.Groups[1].Value);
			}
		}

		public bool Open()
		{
			if (isOpen)
				return true;
			if (DataReceived != null)
			{
				context = SynchronizationContext.Current;
				listener = new TcpListener(IPAddress.Loopback, TcpPort);
				listener.Server.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReuseAddress, true);
				listener.Start();
				Thread reader = new Thread(Accept);
				reader.IsBackground = true;
				reader.Start(listener);
			}
			else
				using (TcpClient probe = new TcpClient())
					probe.Connect(IPAddress.Loopback, TcpPort);
			isOpen = true;
			return true;
		}

		void Accept(object state)
		{
			TcpListener own = (TcpListener)state;
			byte[] chunk = new byte[4096];
			try
			{
				while (true)
				{
					using (TcpClient client = own.AcceptTcpClient())
					{
						NetworkStream stream = client.GetStream();
						int n;
						while ((n = stream.Read(chunk, 0, chunk.Length)) > 0)
							lock (received)
								received.Write(chunk, 0, n);
					}
					if (context != null)
						context.Post(Raise, null);
					else
						Raise(null);
				}
			}
			catch (Exception)
			{
				// The listener was stopped by Close().
			}
		}

		void Raise(object state)
		{
			bool any;
			lock (received)
				any = received.Length > 0;
			CommEvent handler = DataReceived;
			if (any && isOpen && handler != null)
				handler();
		}

		/// <summary>Everything received since the last read.</summary>
		public byte[] Input
		{
			get
			{
				lock (received)
				{
					byte[] data = received.ToArray();
					received.SetLength(0);
					return data;
				}
			}
		}

		public byte[] Output
		{
			set
			{
				if (!isOpen)
					throw new IOException("Port not open");
				using (TcpClient client = new TcpClient())
				{
					client.Connect(IPAddress.Loopback, TcpPort);
					client.GetStream().Write(value, 0, value.Length);
				}
			}
		}

		public bool Close()
		{
			if (listener != null)
				listener.Stop();
			listener = null;
			isOpen = false;
			return true;
		}

		public void Dispose()
		{
			Close();
		}
	}
}
