using System;
using System.Collections;
using System.IO;
using System.Windows.Forms;
using System.Xml;

namespace SmartDeviceTest
{
	/// <summary>
	/// Start screen: the channels of the day files; choosing one shows its listing for today (f3).
	/// </summary>
	public class MainForm : System.Windows.Forms.Form
	{
		// What ViewForm reads: the channels in surfing order, the folder of the day files, the day.
		public static Location curloc = new Location();
		public static string sApPath = Path.GetDirectoryName(typeof(MainForm).Assembly.Location) + Path.DirectorySeparatorChar;
		public static DateTime nCurDT = DateTime.Now;
		public static int nCurDay = (int)nCurDT.DayOfWeek;
		// The listing window on show.
		public static ViewForm f3;

		private ListBox lbChannels = new ListBox();
		private MainMenu mainMenu1 = new MainMenu();

		[STAThread]
		static void Main()
		{
			Application.Run(new MainForm());
		}

		public MainForm()
		{
			this.Text = "TV";
			MenuItem exit = new MenuItem("Exit", new EventHandler(delegate { this.Close(); }));
			MenuItem view = new MenuItem("View", new EventHandler(delegate { ShowSelected(); }));
			this.mainMenu1.MenuItems.Add(exit);
			this.mainMenu1.MenuItems.Add(view);
			this.Menu = this.mainMenu1;
			LoadChannels();
			this.lbChannels.Items.AddRange(curloc.Names.chNames);
			if (this.lbChannels.Items.Count > 0) this.lbChannels.SelectedIndex = 0;
			this.lbChannels.Dock = DockStyle.Fill;
			this.lbChannels.Parent = this;
			this.lbChannels.DoubleClick += new EventHandler(delegate { ShowSelected(); });
			this.lbChannels.KeyDown += new KeyEventHandler(delegate(object o, KeyEventArgs e) { if (e.KeyCode == Keys.Enter) ShowSelected(); });
		}

		/// <summary>
		/// Channel names in order of first appearance: today's file first, then the other days.
		/// A day file that cannot be read adds nothing here; ViewForm reports it when it is shown.
		/// </summary>
		public static void LoadChannels()
		{
			ArrayList names = new ArrayList();
			for (int d = 0; d < 7; d++)
			{
				string day = d == 0 ? ViewForm.GetCurDate() : ((DayOfWeek)d - 1).ToString();
				try
				{
					XmlDocument doc = new XmlDocument();
					doc.XmlResolver = null;
					doc.Load(sApPath + day + ".xml");
					foreach (XmlNode n in doc.SelectNodes("//Channel/CName"))
						if (!names.Contains(n.InnerText)) names.Add(n.InnerText);
				}
				catch (Exception) { }
			}
			curloc.Names.chNames = (string[])names.ToArray(typeof(string));
		}

		private void ShowSelected()
		{
			if (this.lbChannels.SelectedItem != null) ShowChannel((string)this.lbChannels.SelectedItem);
		}

		/// <summary>
		/// Shows today's listing of the channel; a day file that does not parse closes it at once.
		/// </summary>
		public void ShowChannel(string name)
		{
			nCurDT = DateTime.Now;
			nCurDay = (int)nCurDT.DayOfWeek;
			f3 = new ViewForm();
			f3.ShowDay(name, 0);
			if (!f3.IsDisposed) f3.ShowDialog();
			// The channel surfed to last stays selected here.
			if (ViewForm.nCurChannelInd >= 0 && ViewForm.nCurChannelInd < this.lbChannels.Items.Count)
				this.lbChannels.SelectedIndex = ViewForm.nCurChannelInd;
		}
	}

	public class Location
	{
		public Names Names = new Names();
	}

	public class Names
	{
		public string[] chNames = new string[0];
	}
}
