#pragma warning disable 1591

namespace StopWatch
{
	using System;
	using System.Drawing;
	using System.Reflection;
	using System.ComponentModel;
	using System.Windows.Forms;
	using System.Runtime.InteropServices;

	public class Form1 : System.Windows.Forms.Form
	{

		private System.Windows.Forms.MenuItem menuItem1;
		private System.Windows.Forms.MenuItem menuItem2;
		private System.Windows.Forms.Timer timer;
		private System.Windows.Forms.MainMenu mainMenu1;
		private System.Windows.Forms.MenuItem menuItem3;
		private System.Windows.Forms.MenuItem menuItem4;
		private System.Windows.Forms.MenuItem menuItem5;
		private System.Windows.Forms.MenuItem menuItem6;
		private System.Windows.Forms.MenuItem menuItem7;
		private System.Windows.Forms.MenuItem menuItem8;
		
		private System.Drawing.Image background = null;
		/// <summary>
		/// Large digits for hours, minutes and seconds; the ms-prefixed set below is used only for
		/// the millisecond row.
		/// </summary>
		private System.Drawing.Image one =null;
		private System.Drawing.Image two =null;
		private System.Drawing.Image three =null;
		private System.Drawing.Image four =null;
		private System.Drawing.Image five =null;
		private System.Drawing.Image six =null;
		private System.Drawing.Image seven =null;
		private System.Drawing.Image eight =null;
		private System.Drawing.Image nine =null;
		private System.Drawing.Image zero =null;
		private System.Drawing.Image colon =null;
		private System.Drawing.Image msone =null;
		private System.Drawing.Image mstwo =null;
		private System.Drawing.Image msthree =null;
		private System.Drawing.Image msfour =null;
		private System.Drawing.Image msfive =null;
		private System.Drawing.Image mssix =null;
		private System.Drawing.Image msseven =null;
		private System.Drawing.Image mseight =null;
		private System.Drawing.Image msnine =null;
		private System.Drawing.Image mszero =null;

		/// <summary>
		/// Off-screen surface every paint draws into; it is created once, at the client size of the
		/// first paint, and reused afterwards.
		/// </summary>
		private System.Drawing.Bitmap backBuffer = null;

		/// <summary>
		/// These hold only whole quotients, because displayTime divides the long total with integer
		/// division before storing here.
		/// </summary>
		private double hours = 0;
		private double seconds = 0;
		private double minutes = 0;
		private double mseconds = 0;

		/// <summary>
		/// initialTime and finalTime are raw counter ticks; elapsedTime, pausedElapsedTime and
		/// resultTime are milliseconds. elapsedTime covers only the run since the last Start, while
		/// pausedElapsedTime banks all earlier runs.
		/// </summary>
		private long initialTime = 0;
		private long finalTime = 0;
		private long elapsedTime = 0;
		private long pausedElapsedTime = 0;
		private long resultTime = 0;

		private HiResTimer getTime = new HiResTimer();

		/// <summary>
		/// Start as zeros so the first paint shows 00:00:00 and 000 before any tick.
		/// </summary>
		private String shours="00";
		private String sminutes="00";
		private String sseconds="00";
		private String smseconds="000";

		/// <summary>
		/// Layout in pixels: hours at x, minutes at x+60, seconds at x+120, each digit dist to the
		/// right of the one before; milliseconds start at x+msx, y+msy, which is (58, 113).
		/// </summary>
		private int x=8;
		private int y=83;
		private int msx=50;
		private int msy=30;
		private int dist=18;

		/// <summary>
		/// Set by pause, reset and the dialog-opening handlers so the next paint draws the digits;
		/// doPaint then sets it to !timer.Enabled.
		/// </summary>
		private bool firstTime=true;
		
		public Form1()
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();
			// Each image is read from an embedded manifest resource, so these names must match the
			// embedded resource names exactly.
			Assembly assembly = Assembly.GetExecutingAssembly();

			background = new Bitmap(assembly.GetManifestResourceStream("StopWatch.Background.gif"));
			one = new Bitmap(assembly.GetManifestResourceStream("StopWatch.1.jpg"));
			two = new Bitmap(assembly.GetManifestResourceStream("StopWatch.2.jpg"));
			three = new Bitmap(assembly.GetManifestResourceStream("StopWatch.3.jpg"));
			four = new Bitmap(assembly.GetManifestResourceStream("StopWatch.4.jpg"));
			five = new Bitmap(assembly.GetManifestResourceStream("StopWatch.5.jpg"));
			six = new Bitmap(assembly.GetManifestResourceStream("StopWatch.6.jpg"));
			seven = new Bitmap(assembly.GetManifestResourceStream("StopWatch.7.jpg"));
			eight = new Bitmap(assembly.GetManifestResourceStream("StopWatch.8.jpg"));
			nine = new Bitmap(assembly.GetManifestResourceStream("StopWatch.9.jpg"));
			zero = new Bitmap(assembly.GetManifestResourceStream("StopWatch.0.jpg"));
			colon = new Bitmap(assembly.GetManifestResourceStream("StopWatch.Colon.jpg"));

			msone = new Bitmap(assembly.GetManifestResourceStream("StopWatch.MS1.gif"));
			mstwo = new Bitmap(assembly.GetManifestResourceStream("StopWatch.MS2.gif"));
			msthree = new Bitmap(assembly.GetManifestResourceStream("StopWatch.MS3.gif"));
			msfour = new Bitmap(assembly.GetManifestResourceStream("StopWatch.MS4.gif"));
			msfive = new Bitmap(assembly.GetManifestResourceStream("StopWatch.MS5.gif"));
			mssix = new Bitmap(assembly.GetManifestResourceStream("StopWatch.MS6.gif"));
			msseven = new Bitmap(assembly.GetManifestResourceStream("StopWatch.MS7.gif"));
			mseight = new Bitmap(assembly.GetManifestResourceStream("StopWatch.MS8.gif"));
			msnine = new Bitmap(assembly.GetManifestResourceStream("StopWatch.MS9.gif"));
			mszero = new Bitmap(assembly.GetManifestResourceStream("StopWatch.MS0.gif"));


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
			System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(Form1));
			this.mainMenu1 = new System.Windows.Forms.MainMenu();
			this.menuItem1 = new System.Windows.Forms.MenuItem();
			this.menuItem2 = new System.Windows.Forms.MenuItem();
			this.menuItem6 = new System.Windows.Forms.MenuItem();
			this.menuItem5 = new System.Windows.Forms.MenuItem();
			this.menuItem4 = new System.Windows.Forms.MenuItem();
			this.menuItem3 = new System.Windows.Forms.MenuItem();
			this.timer = new System.Windows.Forms.Timer();
			this.menuItem7 = new System.Windows.Forms.MenuItem();
			this.menuItem8 = new System.Windows.Forms.MenuItem();
			
			// Windows CE Menu (Fills the top on WM, command bar on CE)
			this.mainMenu1.MenuItems.Add(this.menuItem1);
			this.mainMenu1.MenuItems.Add(this.menuItem2);
			
			// menuItem1 (main button)
			this.menuItem1.Text = "Start";
			this.menuItem1.Click += new System.EventHandler(this.menuItem1_Click);
			
			// menuItem2 (options button)
			this.menuItem2.MenuItems.Add(this.menuItem4);
			this.menuItem2.MenuItems.Add(this.menuItem5);
			this.menuItem2.MenuItems.Add(this.menuItem6);
			this.menuItem2.MenuItems.Add(this.menuItem8);
			this.menuItem2.MenuItems.Add(this.menuItem7);		
			this.menuItem2.MenuItems.Add(this.menuItem3);
			this.menuItem2.Text = "Options";
			this.menuItem2.Click += new System.EventHandler(this.menuItem2_Click);
			
			//menuItem6
			this.menuItem6.Text="Lap Timer";
			this.menuItem6.Click+=new System.EventHandler(this.menuItem6_Click );
			
			//menuItem5
			this.menuItem5.Text="Countdown";
			this.menuItem5.Click+=new System.EventHandler(this.menuItem5_Click );
			
			//menuItem4
			this.menuItem4.Text="Reset";
			this.menuItem4.Click+=new System.EventHandler(this.menuItem4_Click);
			
			// menuItem3 (exit application)
			this.menuItem3.Text = "Exit";
			this.menuItem3.Click += new System.EventHandler(this.menuItem3_Click);
			
			// timer
			this.timer.Tick += new System.EventHandler(this.doTick);
			
			//menuItem7
			this.menuItem7.Text="About";
			this.menuItem7.Click+=new System.EventHandler(this.menuItem7_Click);
			
			//menuItem8
			this.menuItem8.Text="Help";
			this.menuItem8.Click+=new System.EventHandler(this.menuItem8_Click);
			
			//Form1
			this.Icon =(System.Drawing.Icon)resources.GetObject("$this.Icon");	
			this.Menu = this.mainMenu1;			
			this.Text = "Stopwatch";
			this.Paint +=new PaintEventHandler(this.doPaint );
		}
		#endregion

		/// <summary>
		/// The main entry point for the application.
		/// </summary>
		static void Main() 
		{
			// Closing this form ends the message loop started here, which ends the application.
			Application.Run(new Form1());
		}

		private void menuItem2_Click(object sender, System.EventArgs e)
		{
		}

		private void doTick(object sender, System.EventArgs e)
		{
			// Measures only from the initialTime of the current run; displayTime adds the banked
			// paused time, and Invalidate then triggers doPaint.
			finalTime=getTime.timeNow;
			elapsedTime=getTime.timeDifference(initialTime,finalTime);
			displayTime();
			Invalidate();

		}

		private void displayTime()
		{
			// Worked example: 3,723,456 ms gives 3723456/3600000 = 1 hour, remainder 123456/60000
			// = 2 minutes, remainder 3456/1000 = 3 seconds and 456 ms, shown as 01:02:03 and 456.
			resultTime=elapsedTime+pausedElapsedTime;
			hours=resultTime/3600000;
			minutes=(resultTime%3600000)/60000;
			seconds=((resultTime%3600000)%60000)/1000;
			mseconds=((resultTime%3600000)%60000)%1000;
			int ihours=Convert.ToInt32(hours);
			int iminutes=Convert.ToInt32(minutes);
			int iseconds=Convert.ToInt32(seconds);
			int ims=Convert.ToInt32(mseconds);
			shours=Convert.ToString(ihours);
			sminutes=Convert.ToString(iminutes);
			sseconds=Convert.ToString(iseconds);
			smseconds=Convert.ToString(ims);
			if(shours.Length<2){shours="0"+shours;}
			if(sminutes.Length<2){sminutes="0"+sminutes;}
			if(sseconds.Length<2){sseconds="0"+sseconds;}
			// Milliseconds are 0 to 999, so the string has one to three characters: 7 becomes
			// "007" and 45 becomes "045".
			if(smseconds.Length<3)
			{
				if(smseconds.Length==2)
				{
					smseconds="0"+smseconds;
				}
				else
				{
					smseconds="00"+smseconds;
				}
			}
		}

		/// <summary>
		/// Toggles between running and paused, using the timer's Enabled flag as the only run
		/// state.
		/// </summary>
		private void menuItem1_Click(object sender, System.EventArgs e)
		{
			if(timer.Enabled==false)
			{
				// Disabling Options makes Reset, Countdown and the other entries unreachable while
				// the clock runs.
				menuItem2.Enabled=false;
				menuItem1.Text="Pause";
				// A new base reading for each run; earlier runs are already banked in
				// pausedElapsedTime.
				initialTime=getTime.timeNow;
				timer.Enabled=true;
			}
			else
			{
				// Banks the span measured by the last tick. Example: run 2000 ms and pause, so
				// 2000 is banked; after Start, a tick 500 ms later shows 2500.
				pausedElapsedTime+=elapsedTime;
				timer.Enabled=false;
				firstTime=true;
				menuItem2.Enabled=true;
				menuItem1.Text="Start";
			}
		}

		private void menuItem3_Click(object sender, System.EventArgs e)
		{
			Close();
		}

		private void menuItem4_Click(object sender, System.EventArgs e)
		{
			// Zeroes both parts and reformats so the strings read zero. Because Options is
			// disabled while running, this happens only while paused.
			pausedElapsedTime=0;
			elapsedTime=0;
			firstTime=true;
			displayTime();
			this.Invalidate();
		}

		private void menuItem5_Click(object sender, System.EventArgs e)
		{
			// Marks the digits to be drawn when the form repaints after the dialog.
			firstTime=true;
			Countdown countdown= new Countdown();
			// ShowDialog blocks here until the Countdown form closes, whereas the lap timer below
			// is opened with Show and returns at once.
			countdown.ShowDialog();


		}

		private void menuItem6_Click(object sender, System.EventArgs e)
		{
			firstTime=true;
			Multiple lapTimer=new Multiple();
			lapTimer.Show();
		}
		/// <summary>
		/// Left empty so the window is not erased before doPaint, which covers the client area
		/// itself by copying the back buffer.
		/// </summary>
		protected override void OnPaintBackground(PaintEventArgs prevent){}

		private void doPaint(object sender, System.Windows.Forms.PaintEventArgs e)
		{
			// Created on first paint because ClientSize is known by then.
			if(backBuffer == null) backBuffer = new Bitmap(ClientSize.Width, ClientSize.Height);
			Graphics g = Graphics.FromImage(backBuffer) ;
			try
			{
				g.Clear(System.Drawing.Color.White);
				// Clearing and drawing the background each time removes the previous frame's
				// digits.
				g.DrawImage(background,0,0);
				// While paused firstTime stays set, so every repaint draws the digits again.
				if (timer.Enabled==true || firstTime==true)
				{
					
					// Only the first two characters are drawn, so from 100 hours on the third
					// digit is not shown. Each character selects its digit image; any other
					// character draws nothing.
					for(int i=0;i<=1 && i<shours.Length;i++)
					{
						
						String si=shours.Substring(i,1);
					
						switch(si)
					
						{
							case "0":
								g.DrawImage(zero,x+(i*dist),y);
								break;
							case "1":
								g.DrawImage(one,x+(i*dist),y);
								break;
							case "2":
								g.DrawImage(two,x+(i*dist),y);
								break;
							case "3":
								g.DrawImage(three,x+(i*dist),y);
								break;
							case "4":
								g.DrawImage(four,x+(i*dist),y);
								break;
							case "5":
								g.DrawImage(five,x+(i*dist),y);
								break;
							case "6":
								g.DrawImage(six,x+(i*dist),y);
								break;
							case "7":
								g.DrawImage(seven,x+(i*dist),y);
								break;
							case "8":
								g.DrawImage(eight,x+(i*dist),y);
								break;
							case "9":
								g.DrawImage(nine,x+(i*dist),y);
								break;
						}
					}
					for(int i=0;i<=1 && i<sminutes.Length;i++)
					{

						String si=sminutes.Substring(i,1);
						switch(si)
						
						{						
						case "0":
							g.DrawImage(zero,(x+60)+i*dist,y);
							break;
						case "1":
							g.DrawImage(one,(x+60)+i*dist,y);
							break;
						case "2":
							g.DrawImage(two,(x+60)+i*dist,y);
							break;
						case "3":
							g.DrawImage(three,(x+60)+i*dist,y);
							break;
						case "4":
							g.DrawImage(four,(x+60)+i*dist,y);
							break;
						case "5":
							g.DrawImage(five,(x+60)+i*dist,y);
							break;
						case "6":
							g.DrawImage(six,(x+60)+i*dist,y);
							break;
						case "7":
							g.DrawImage(seven,(x+60)+i*dist,y);
							break;
						case "8":
							g.DrawImage(eight,(x+60)+i*dist,y);
							break;
						case "9":
							g.DrawImage(nine,(x+60)+i*dist,y);
							break;
						}
					}
					for(int i=0;i<=1 && i<sseconds.Length;i++)
					{

						String si=sseconds.Substring(i,1);
						switch(si)
						{
						case "0":
							g.DrawImage(zero,(x+120)+i*dist,y);
							break;
						case "1":
							g.DrawImage(one,(x+120)+i*dist,y);
							break;
						case "2":
							g.DrawImage(two,(x+120)+i*dist,y);
							break;
						case "3":
							g.DrawImage(three,(x+120)+i*dist,y);
							break;
						case "4":
							g.DrawImage(four,(x+120)+i*dist,y);
							break;
						case "5":
							g.DrawImage(five,(x+120)+i*dist,y);
							break;
						case "6":
							g.DrawImage(six,(x+120)+i*dist,y);
							break;
						case "7":
							g.DrawImage(seven,(x+120)+i*dist,y);
							break;
						case "8":
							g.DrawImage(eight,(x+120)+i*dist,y);
							break;
						case "9":
							g.DrawImage(nine,(x+120)+i*dist,y);
							break;
						}
					}
				
					// After padding smseconds is three characters, so with the default fields
					// these digits land at x 58, 76 and 94.
					for(int i=0;i<=3 && i<smseconds.Length;i++)
					{

						String si=smseconds.Substring(i,1);
						switch(si)
						{
						case "0":
							g.DrawImage(mszero,x+msx+(i*dist),y+msy);
							break;
						case "1":
							g.DrawImage(msone,x+msx+(i*dist),y+msy);
							break;
						case "2":
							g.DrawImage(mstwo,x+msx+(i*dist),y+msy);
							break;
						case "3":
							g.DrawImage(msthree,x+msx+(i*dist),y+msy);
							break;
						case "4":
							g.DrawImage(msfour,x+msx+(i*dist),y+msy);
							break;
						case "5":
							g.DrawImage(msfive,x+msx+(i*dist),y+msy);
							break;
						case "6":
							g.DrawImage(mssix,x+msx+(i*dist),y+msy);
							break;
						case "7":
							g.DrawImage(msseven,x+msx+(i*dist),y+msy);
							break;
						case "8":
							g.DrawImage(mseight,x+msx+(i*dist),y+msy);
							break;
						case "9":
							g.DrawImage(msnine,x+msx+(i*dist),y+msy);
							break;
						}
					}
					// The two colons at x+40 and x+100 separate hours from minutes and minutes
					// from seconds.
					g.DrawImage(colon,x+40,y);
					g.DrawImage(colon,x+100,y);
					// Cleared only while running, so later paints while paused keep the time.
					firstTime=!timer.Enabled;
				}
			}
			
			finally
			
			{
				// The Graphics made from the buffer is released on every paint, even if a draw
				// throws.
				if (g != null)
					g.Dispose();
			}
			// The finished frame is copied to the screen in a single draw.
			e.Graphics.DrawImage(backBuffer,0,0);

		}

		private void menuItem7_Click(object sender, System.EventArgs e)
		{
			// Marks the digits to be drawn on the next repaint.
			firstTime=true;
			About about=new About();
			about.Show();
		}

		private void menuItem8_Click(object sender, System.EventArgs e)
		{
			firstTime=true;
			string message =  "Help" + "\n\n";
				
			message += "Most things are self-explanatory but I’ll go over the basics just to be thorough.\n\nThe time format is hours:minutes:seconds and milliseconds being the smaller numbers underneath. On the each of the Lap Timer stop times, milliseconds are added after seconds.\n\nFor the StopWatch, START will activate the timer, PAUSE will freeze the timer and RESET will bring the timer back to zero.\n\nTo use Countdown, enter the hours, minutes and seconds into the boxes and press START. If you press PAUSE the countdown will be halted until you press START again. When the countdown has reached zero an alarm will sound (the phone’s volume buttons will alter the volume of the alarm). RESET will bring the countdown back to the previously enter time and also allow a new start time to be entered.\n\nThe Lap Timer can record up to five stop times. Press START to activate the time and use the number keys 1, 2, 3, and 4 to record the first 4 lap times. By pressing STOP the timer will halt and the fifth time will be displayed on the display itself. You may press stop at anytime, useful if you only wish, say, two lap times. RESET will clear everything and bring the timer back to zero again.\n\nIf are the drawer of the StopWatch icon, I will either credit you or change the icon, as per your wishes. You can send me a message at www.MoDaCo.com (alias TimerFan).";
			MessageBox.Show(message, "About");
		}
	}

	/// <summary>
	/// Reads the performance counter through CoreDll.dll: timeNow returns raw ticks, and
	/// timeDifference turns a tick span into milliseconds using the frequency read once in the
	/// constructor.
	/// </summary>
	public class HiResTimer
	{
		[DllImport("CoreDll.dll")]

		public static extern int QueryPerformanceFrequency(ref long lpFrequency);  
		[DllImport("CoreDll.dll")]

		public static extern int QueryPerformanceCounter(ref long lpPerformanceCount);
		/// <summary>
		/// Counter ticks per second, read once in the constructor.
		/// </summary>
		private long freq = 0;

		private long now = 0;

		private long returnNow =0;

		public HiResTimer()
		{
			// A zero return means the frequency could not be read; freq then stays 0 and the
			// constructor only shows a message.
			if (QueryPerformanceFrequency(ref freq) == 0)
			{
				String message = "Failed to initialize timer.";
				MessageBox.Show(message, "about");
			}

		}

		public long timeNow
		{
			get 
			{ 
				// Returns raw ticks, so only differences passed through timeDifference have
				// meaning. The value is also kept in the now field.
				QueryPerformanceCounter(ref now);
				return now;
			}
		}

		public long timeDifference(long start, long stop)
		{
			// Multiplying before dividing keeps sub-second precision in integer math: with freq
			// 1,000,000, a span of 2,500,000 ticks gives 2,500,000,000 / 1,000,000 = 2500 ms.
			return ((stop - start) * 1000) / freq;
		}
	}
}

#pragma warning restore 1591
