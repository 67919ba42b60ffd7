/*
 * Shows one channel's programme schedule for the current broadcast day and lets the user step
 * between channels. ShowDay builds a file path from the application folder and the weekday name
 * from GetCurDate. ParseXMLbyReader streams that XML file, fills the static list view with the
 * channel's items and returns the index of the programme airing now, which ShowDay selects and
 * scrolls to. SurfChannel moves the channel name held by MainForm.f3 forward or back with
 * wraparound, then calls ShowDay again. DoShowDetails opens a modal Details form for the static
 * CurSel. A parse failure closes the form.
 */
using System;
using System.Xml;
using System.IO;
using System.Drawing; 
using System.ComponentModel;
using System.Windows.Forms;

namespace SmartDeviceTest
{
	public class ViewForm : System.Windows.Forms.Form
	{
		private System.Windows.Forms.MainMenu mainMenu1f3;
		private System.Windows.Forms.MenuItem menuItem1f3;
		private System.Windows.Forms.MenuItem menuItem2f3;
		private System.Windows.Forms.MenuItem menuItem3f3;
		private System.Windows.Forms.MenuItem menuItem4f3;

		private System.Windows.Forms.MenuItem menuItem1;

		// Our listview control.
		static MyListView olv;
		public string sCurChannel="";
		string sPath="";
		static public int nIndToSel=0;
		/// <summary>
		/// Stays -1 until ShowDay runs, and is also -1 when the name is not in chNames, because
		/// Array.IndexOf returns -1 on no match.
		/// </summary>
		static public int nCurChannelInd=-1;

		public static Selection CurSel;

		public ViewForm()
		{
			InitializeComponent();
			// The list view is static, so each new ViewForm replaces the one the field held
			// before.
			olv = new MyListView();
			// Make it as big as the form.
			olv.Parent = this;
			olv.Bounds = new System.Drawing.Rectangle(0, 0, ClientSize.Width, ClientSize.Height);
		}

		public void ShowDay(string sCName, int nCorrect)
		{
			nCurChannelInd=System.Array.IndexOf(MainForm.curloc.Names.chNames,sCName,0,MainForm.curloc.Names.chNames.Length);
			// Reset list view.
			olv.Items.Clear();
			sCurChannel=sCName;
			sPath=MainForm.sApPath+GetCurDate()+".xml";
			nIndToSel=this.ParseXMLbyReader(sPath, sCName);
			if (nIndToSel==-5) { ///////ERROR parsing XML-file? 
				this.Close();
				return;
			}

			// nCorrect only shifts the scroll target, not the selection; SurfChannel passes 0.
			olv.EnsureVisible(nIndToSel+nCorrect);
			olv.SelectedIndex=nIndToSel;
			olv.Refresh();
		}

		private int ParseXMLbyReader(string sPath, string sCName)
		{
			int nOut;
			try 
			{
				// Any failure from here on (missing file, malformed XML, a bad Time attribute)
				// lands in the catch and yields -5.
				FileStream fs = new FileStream(sPath, FileMode.Open);
				XmlTextReader xr = new XmlTextReader(fs);
				xr.XmlResolver = null;
				bool fInChannel = false;
				int nItem = 0;
				// Each channel starts again from the first programme.
				nIndToSel = 0;
				TimeSpan curTimeSpan=DateTime.Now.TimeOfDay;
				// The title shows the first two letters of the weekday name, then the channel.
				this.Text="["+GetCurDate().Substring(0,2)+"] "+sCName;
				double dMinTime=Double.MaxValue;
				while(xr.Read()) 
				{
					if (xr.NodeType == XmlNodeType.EndElement) {
						// Reading stops at the close of the matching channel, so later channels
						// are never read.
						if (xr.Name == "Channel" && fInChannel) 
						{
							break;
						}
						else
						{
							continue;
						}
					}
					if (xr.Name == "CName") 
					{	
						// Steps onto the text node inside CName so that Value holds the channel
						// name.
						xr.Read();
						if (xr.Value == sCName) 
						{
							fInChannel=true;
						}

					}
					if (xr.Name == "Item") 
					{
						if (fInChannel) 
						{
							
							bool fInfo=false;
							if (xr.GetAttribute("Info")!=null) fInfo=true;
							olv.Items.Add(new TVItem(xr.GetAttribute("Time"), xr.GetAttribute("Prog"), fInfo));
							nItem++;

							
							// Time is read as hours from characters 0–1 and minutes from 3–4. For
							// example "20:30" gives 1230 minutes.
							TimeSpan curProgTimeSpan=new TimeSpan(int.Parse(xr.GetAttribute("Time").Substring(0,2)),int.Parse(xr.GetAttribute("Time").Substring(3,2)),0);


							// From 06:00 the item with the smallest positive gap before now wins.
							// At 20:30 (1230), items 19:00, 20:00 and 21:00 give gaps 90, 30 and
							// −30, so 20:00 is chosen (nItem 2, index 1).
							if (curTimeSpan.TotalMinutes>=360 && curTimeSpan.TotalMinutes-curProgTimeSpan.TotalMinutes<dMinTime && curTimeSpan.TotalMinutes-curProgTimeSpan.TotalMinutes>0)
							{
								dMinTime=Math.Abs(curTimeSpan.TotalMinutes-curProgTimeSpan.TotalMinutes);
								nIndToSel=nItem;
							} //time > 06:00
							// Before 06:00 the day runs on past midnight. Every item at or after
							// 06:00 is taken in turn, then any item starting before now overrides
							// it. At 01:15 an item at 00:30 wins and one at 02:00 does not.
							if (curTimeSpan.TotalMinutes<360) 
							{
								//time<06:00
								if (curProgTimeSpan.TotalMinutes>=360) 
								{
									dMinTime=1440-curProgTimeSpan.TotalMinutes;
									nIndToSel=nItem;
								}
								if (curTimeSpan.TotalMinutes>curProgTimeSpan.TotalMinutes)
								{
									dMinTime=Math.Abs(curTimeSpan.TotalMinutes-curProgTimeSpan.TotalMinutes);
									nIndToSel=nItem;
								}
							}
						
						}//if fInChannel
					}//if item
				}//while
				// nItem is counted after the Add, so nIndToSel holds a 1-based position and is
				// shifted back to the 0-based list index. A result of 0 means no item matched.
				if (nIndToSel>0) nIndToSel=nIndToSel-1;
				xr.Close();
				fs.Close();
				nOut=nIndToSel;
			} catch 
			{
				MessageBox.Show("Ошибка! Проверьте наличие файлов базы данных и её валидность.",this.Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation );
				return -5;
			}
			return nOut;
		}

		public static string GetCurDate() {

			string s1;
			s1=Enum.ToObject(typeof(DayOfWeek),MainForm.nCurDay).ToString();
			// Before 06:00 the previous weekday's file is used. On Sunday that is Saturday, named
			// directly, because nCurDay-1 would fall below the enum range.
			if (DateTime.Now.Hour<6)
			{
				if (MainForm.nCurDT.DayOfWeek!=DayOfWeek.Sunday)
				{
					s1=Enum.ToObject(typeof(DayOfWeek),MainForm.nCurDay-1).ToString();
				}
				else
				{
					s1=DayOfWeek.Saturday.ToString();
				}
			}
			return s1;
		}
		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			base.Dispose( disposing );
		}

		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.mainMenu1f3 = new System.Windows.Forms.MainMenu();
			this.menuItem1f3 = new System.Windows.Forms.MenuItem();
			this.menuItem2f3 = new System.Windows.Forms.MenuItem();
			this.menuItem3f3 = new System.Windows.Forms.MenuItem();
			this.menuItem4f3 = new System.Windows.Forms.MenuItem();
			this.menuItem1 = new System.Windows.Forms.MenuItem();
			// 
			// mainMenu1f3
			// 
			this.mainMenu1f3.MenuItems.Add(this.menuItem1f3);
			this.mainMenu1f3.MenuItems.Add(this.menuItem2f3);
			// 
			// menuItem1f3
			// 
			this.menuItem1f3.Text = "Done";
			this.menuItem1f3.Click += new System.EventHandler(this.menuItem1_Click);
			// 
			// menuItem2f3
			// 
			this.menuItem2f3.MenuItems.Add(this.menuItem3f3);
			this.menuItem2f3.MenuItems.Add(this.menuItem4f3);
			this.menuItem2f3.MenuItems.Add(this.menuItem1);
			this.menuItem2f3.Text = "Menu";
			// 
			// menuItem3f3
			// 
			this.menuItem3f3.Text = "Next Channel";
			this.menuItem3f3.Click += new System.EventHandler(this.menuItem3_Click);
			// 
			// menuItem4f3
			// 
			this.menuItem4f3.Text = "Previous Channel";
			this.menuItem4f3.Click += new System.EventHandler(this.menuItem4_Click);
			// 
			// menuItem1
			// 
			this.menuItem1.Text = "Details...";
			this.menuItem1.Click += new System.EventHandler(this.menuItem1_Click_1);
			// 
			// Menu
			// 
			this.Menu = this.mainMenu1f3;

		}
		#endregion


		private void menuItem1_Click(object sender, System.EventArgs e)
		{
			this.Close();
		}
		/// <summary>
		/// Expects "Next" or "Prior"; any other value leaves the channel unchanged. If the current
		/// name is not found, nothing changes either. Either way the list is reloaded.
		/// </summary>
		public static void SurfChannel (string sOrient)
		{
			bool fDone=false;
			for (int i=0; i<=MainForm.curloc.Names.chNames.Length-1;i++)
			{
				if (MainForm.curloc.Names.chNames[i]==MainForm.f3.sCurChannel) 
				{
					if (sOrient=="Next") 
					{
						// Past the last channel it wraps to the first; the Prior branch wraps from
						// the first to the last.
						if (i==MainForm.curloc.Names.chNames.Length-1) 
						{
							MainForm.f3.sCurChannel=MainForm.curloc.Names.chNames[0];
							nCurChannelInd=0;
						}
						else 
						{
							MainForm.f3.sCurChannel=MainForm.curloc.Names.chNames[i+1];
							nCurChannelInd=i+1;
						}
					}
					if (sOrient=="Prior") 
					{
						if (i==0) 
						{
							nCurChannelInd=MainForm.curloc.Names.chNames.Length-1;
							MainForm.f3.sCurChannel=MainForm.curloc.Names.chNames[MainForm.curloc.Names.chNames.Length-1];
						} else 
						{
							nCurChannelInd=i-1;
							MainForm.f3.sCurChannel=MainForm.curloc.Names.chNames[i-1];
						}
					}
					fDone=true;
				} 
				if (fDone) break;

			}
			MainForm.f3.ShowDay(MainForm.f3.sCurChannel,0);
		}

		private void menuItem3_Click(object sender, System.EventArgs e)
		{
			ViewForm.SurfChannel("Next");
		}

		private void menuItem4_Click(object sender, System.EventArgs e)
		{
			ViewForm.SurfChannel("Prior");
		}

		public static void DoShowDetails()
		{
			Details dForm = new Details();
			// Passes the current channel with the static CurSel fields. The dialog is disposed
			// once it closes.
			dForm.ShowDetails(MainForm.f3.sCurChannel,CurSel.Time,CurSel.Text, CurSel.fInfo); // show details test
			dForm.ShowDialog();
			dForm.Dispose();
		}

		private void menuItem1_Click_1(object sender, System.EventArgs e)
		{
			DoShowDetails();
		}
	}

	public struct Selection
	{
		public string Channel;
		public string Time;
		public string Text;
		public bool fInfo;
	}

	enum MailIcon
	{
		unopened,
		opened
	}
}
