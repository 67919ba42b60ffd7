using System;
using System.Drawing;
using System.Windows.Forms;
using System.Xml;

namespace SmartDeviceTest
{
	/// <summary>
	/// Details of one programme: its time, title and the Info text the day file holds for it.
	/// </summary>
	public class Details : System.Windows.Forms.Form
	{
		private Label lblInfo = new Label();
		private MainMenu mainMenu1 = new MainMenu();
		public string Info = "";

		public Details()
		{
			this.mainMenu1.MenuItems.Add(new MenuItem("Done", new EventHandler(delegate { this.Close(); })));
			this.Menu = this.mainMenu1;
			this.lblInfo.Dock = DockStyle.Fill;
			this.lblInfo.Parent = this;
		}

		public void ShowDetails(string channel, string time, string text, bool fInfo)
		{
			if (fInfo) Info = ReadInfo(channel, time);
			this.Text = channel;
			this.lblInfo.Text = time + " " + text + "\n\n" + Info;
		}

		/// <summary>
		/// The Info attribute of the channel's programme at that time in today's day file.
		/// </summary>
		private static string ReadInfo(string channel, string time)
		{
			try
			{
				XmlDocument doc = new XmlDocument();
				doc.XmlResolver = null;
				doc.Load(MainForm.sApPath + ViewForm.GetCurDate() + ".xml");
				foreach (XmlElement ch in doc.SelectNodes("//Channel"))
				{
					XmlNode name = ch.SelectSingleNode("CName");
					if (name == null || name.InnerText != channel) continue;
					foreach (XmlElement item in ch.SelectNodes("Item"))
						if (item.GetAttribute("Time") == time) return item.GetAttribute("Info");
				}
			}
			catch (Exception e)
			{
				return e.Message;
			}
			return "";
		}
	}
}
