/*
 * Runs a countdown timer form: Start reads hours, minutes and seconds from three text boxes into
 * one millisecond total, and each timer tick subtracts the running elapsed time plus any time
 * banked by earlier pauses. displayTime splits what remains into zero-padded digit strings, and
 * doPaint draws those strings as digit images onto a back buffer before copying it to the screen.
 * Pause banks the elapsed time. Reset clears the banked and current elapsed time. When the count
 * reaches zero, the timer stops, the alarm sound plays, and the same counters are cleared. The
 * Options menu is disabled while the timer runs, so Reset and Back can only be used while stopped.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using System.Threading;
using System.Reflection;
using System.Runtime.InteropServices;


namespace StopWatch
{
	/// <summary>
	/// Class for counting down the time
	/// </summary>
	public class Countdown : System.Windows.Forms.Form
	{
		/// <summary>
		/// The three entry boxes are switched to numeric input in the constructor and are disabled
		/// while counting.
		/// </summary>
		private System.Windows.Forms.TextBox tbHrs;
		private System.Windows.Forms.TextBox tbSecs;
		private System.Windows.Forms.TextBox tbMins;
		private System.Windows.Forms.MainMenu mainMenu1;
		private System.Windows.Forms.MenuItem menuItem1;
		private System.Windows.Forms.MenuItem menuItem2;
		private System.Windows.Forms.MenuItem menuItem3;
		private System.Windows.Forms.MenuItem menuItem4;
		private System.Windows.Forms.Timer timer;

		//Below is all the variables needed for the class. 
		//The sound object
		private Sound alarmSound;
		//Images...
		private System.Drawing.Image background = null;
		/// <summary>
		/// Each image is drawn for the matching character in the hour, minute and second strings.
		/// </summary>
		private System.Drawing.Image one = null;
		private System.Drawing.Image two = null;
		private System.Drawing.Image three = null;
		private System.Drawing.Image four = null;
		private System.Drawing.Image five = null;
		private System.Drawing.Image six = null;
		private System.Drawing.Image seven = null;
		private System.Drawing.Image eight = null;
		private System.Drawing.Image nine = null;
		private System.Drawing.Image zero = null;
		private System.Drawing.Image colon = null;

		//Images for the miliseconds...
		private System.Drawing.Image msone = null;
		/// <summary>
		/// Smaller digit images, used only for the three millisecond characters.
		/// </summary>
		private System.Drawing.Image mstwo = null;
		private System.Drawing.Image msthree = null;
		private System.Drawing.Image msfour = null;
		private System.Drawing.Image msfive = null;
		private System.Drawing.Image mssix = null;
		private System.Drawing.Image msseven = null;
		private System.Drawing.Image mseight = null;
		private System.Drawing.Image msnine = null;
		private System.Drawing.Image mszero = null;

		/// <summary>
		/// Created once from the client size on the first paint and reused by every later paint.
		/// </summary>
		private System.Drawing.Bitmap backBuffer = null;

		/// <summary>
		/// Whole numbers are stored here, because the divisions in displayTime are done on long
		/// values before assignment.
		/// </summary>
		private double hours = 0;
		private double seconds = 0;
		private double minutes = 0;
		private double mseconds = 0;
		/// <summary>
		/// Total countdown length in milliseconds, rebuilt from the text boxes each time Start is
		/// pressed.
		/// </summary>
		private long countDownSetTime;
		/// <summary>
		/// Time reading taken at the latest Start; doTick measures elapsedTime from it.
		/// </summary>
		private long initialTime = 0;
		private long finalTime = 0;
		private long elapsedTime = 0;
		/// <summary>
		/// Sum of the elapsed times of earlier runs that ended with Pause; it is cleared by Reset
		/// and on expiry.
		/// </summary>
		private long pausedElapsedTime = 0;
		private long resultTime = 0;
		private HiResTimer getTime = new HiResTimer();
		/// <summary>
		/// Digit strings read by doPaint; they hold two characters (three for milliseconds) after
		/// displayTime pads them.
		/// </summary>
		private string shours = "00";
		private string sminutes = "00";
		private string sseconds = "00";
		private string smseconds = "000";

		//These are used to position the numbers on the screen - so
		//if you change these you will have to change them in the Paint
		//method also
		int x = 8;
		/// <summary>
		/// Example: the second minute digit is drawn at x + 60 + dist = 8 + 60 + 17 = 85.
		/// </summary>
		int y = 15;
		int msx = 50;
		int msy = 30;
		int dist = 17;
		/// <summary>
		/// While true, doPaint draws the digits even though the timer is stopped.
		/// </summary>
		bool firstTime = true;

		//This is the enum and function for creating a numbers only keypad...
		public enum InputMode
		{
			/// <summary>
			/// The underlying values 0 to 3 are sent unchanged as the message parameter, so the
			/// member order must stay as it is.
			/// </summary>
			Spell, T9, Numbers, Text
		}

		/// <summary>
		/// Native calls from the Windows CE coredll, used to reach the window handle behind a
		/// managed control.
		/// </summary>
		[DllImport("coredll.dll")]
		static extern IntPtr GetCapture();
		[DllImport("coredll.dll")]
		static extern IntPtr GetWindow(IntPtr hWnd, int uCmd);
		[DllImport("coredll.dll")]
		static extern uint SendMessage(IntPtr hWnd, uint msg, uint wParam, uint lParam);
		/// <summary>
		/// Passed to GetWindow to fetch the first child window of the captured window.
		/// </summary>
		private const int GW_CHILD = 5; 

		private const uint EM_SETINPUTMODE = 222;  

		/// <summary>
		/// Turning Capture on briefly makes the control the capture window, so GetCapture returns
		/// its handle. Capture is released at once, and the mode message is sent to that window's
		/// first child.
		/// </summary>
		public static void SetInputMode(System.Windows.Forms.Control ctrl, InputMode mode)  
		{   
			ctrl.Capture = true; 
			IntPtr currentCaptureWindow = GetCapture();   
			ctrl.Capture = false;   
			IntPtr edit = GetWindow(currentCaptureWindow, GW_CHILD);   
			SendMessage(edit, EM_SETINPUTMODE, 0, (uint)mode); 
		}


		/// <summary>
		/// SetInputMode is called after InitializeComponent, because the text boxes must already
		/// exist.
		/// </summary>
		public Countdown()
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();
			// Only the three entry boxes get numeric input mode.
			SetInputMode(this.tbHrs, InputMode.Numbers);
			SetInputMode(this.tbMins, InputMode.Numbers);
			SetInputMode(this.tbSecs, InputMode.Numbers);

			//All of the following is getting all the numbers from the resource file, so they
			//can be displayed in the Paint method. 
			Assembly asm = System.Reflection.Assembly.GetExecutingAssembly();
			// Each resource name must match an embedded resource; Bitmap is built from the
			// returned stream.
			background = new Bitmap(asm.GetManifestResourceStream("StopWatch.Countdown.gif"));
			one = new Bitmap(asm.GetManifestResourceStream("StopWatch.B1.gif"));
			two = new Bitmap(asm.GetManifestResourceStream("StopWatch.B2.gif"));
			three = new Bitmap(asm.GetManifestResourceStream("StopWatch.B3.gif"));
			four = new Bitmap(asm.GetManifestResourceStream("StopWatch.B4.gif"));
			five = new Bitmap(asm.GetManifestResourceStream("StopWatch.B5.gif"));
			six = new Bitmap(asm.GetManifestResourceStream("StopWatch.B6.gif"));
			seven = new Bitmap(asm.GetManifestResourceStream("StopWatch.B7.gif"));
			eight = new Bitmap(asm.GetManifestResourceStream("StopWatch.B8.gif"));
			nine = new Bitmap(asm.GetManifestResourceStream("StopWatch.B9.gif"));
			zero = new Bitmap(asm.GetManifestResourceStream("StopWatch.B0.gif"));
			colon = new Bitmap(asm.GetManifestResourceStream("StopWatch.BColon.gif"));

			//The miliseconds images...
			msone = new Bitmap(asm.GetManifestResourceStream("StopWatch.MSB1.gif"));
			mstwo = new Bitmap(asm.GetManifestResourceStream("StopWatch.MSB2.gif"));
			msthree = new Bitmap(asm.GetManifestResourceStream("StopWatch.MSB3.gif"));
			msfour = new Bitmap(asm.GetManifestResourceStream("StopWatch.MSB4.gif"));
			msfive = new Bitmap(asm.GetManifestResourceStream("StopWatch.MSB5.gif"));
			mssix = new Bitmap(asm.GetManifestResourceStream("StopWatch.MSB6.gif"));
			msseven = new Bitmap(asm.GetManifestResourceStream("StopWatch.MSB7.gif"));
			mseight = new Bitmap(asm.GetManifestResourceStream("StopWatch.MSB8.gif"));
			msnine = new Bitmap(asm.GetManifestResourceStream("StopWatch.MSB9.gif"));
			mszero = new Bitmap(asm.GetManifestResourceStream("StopWatch.MSB0.gif"));

			// The alarm is loaded once here and played by displayTime when the count reaches zero.
			alarmSound = new Sound(asm.GetManifestResourceStream("StopWatch.Alarm.wav"));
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
			this.tbHrs = new System.Windows.Forms.TextBox();
			this.tbSecs = new System.Windows.Forms.TextBox();
			this.tbMins = new System.Windows.Forms.TextBox();
			this.mainMenu1 = new System.Windows.Forms.MainMenu();
			this.menuItem1 = new System.Windows.Forms.MenuItem();
			this.menuItem2 = new System.Windows.Forms.MenuItem();
			this.menuItem3 = new System.Windows.Forms.MenuItem();
			this.menuItem4 = new System.Windows.Forms.MenuItem();
			this.timer = new System.Windows.Forms.Timer();
			// 
			// tbHrs
			// 
			this.tbHrs.Location = new System.Drawing.Point(44, 88);
			this.tbHrs.MaxLength = 2;
			this.tbHrs.Size = new System.Drawing.Size(24, 25);
			this.tbHrs.Text = "00";
			// 
			// tbSecs
			// 
			this.tbSecs.Location = new System.Drawing.Point(108, 88);
			this.tbSecs.MaxLength = 2;
			this.tbSecs.Size = new System.Drawing.Size(24, 25);
			this.tbSecs.Text = "30";
			// 
			// tbMins
			// 
			this.tbMins.Location = new System.Drawing.Point(76, 88);
			this.tbMins.MaxLength = 2;
			this.tbMins.Size = new System.Drawing.Size(24, 25);
			this.tbMins.Text = "00";
			// 
			// mainMenu1
			// 
			this.mainMenu1.MenuItems.Add(this.menuItem1);
			this.mainMenu1.MenuItems.Add(this.menuItem2);
			// 
			// menuItem1
			// 
			this.menuItem1.Text = "Start";
			this.menuItem1.Click += new System.EventHandler(this.menuItem1_Click);
			// 
			// menuItem2
			// 
			this.menuItem2.MenuItems.Add(this.menuItem4);
			this.menuItem2.MenuItems.Add(this.menuItem3);
			this.menuItem2.Text = "Options";
			// 
			// menuItem3
			// 
			this.menuItem3.Text = "Back";
			this.menuItem3.Click += new System.EventHandler(this.menuItem3_Click);
			// 
			// menuItem4
			// 
			this.menuItem4.Text = "Reset";
			this.menuItem4.Click += new System.EventHandler(this.menuItem4_Click);
			// 
			// timer
			// 
			this.timer.Tick += new System.EventHandler(this.doTick);
			// 
			// Countdown
			// 
			this.Controls.Add(this.tbHrs);
			this.Controls.Add(this.tbMins);
			this.Controls.Add(this.tbSecs);
			this.Menu = this.mainMenu1;
			this.Text = "Countdown";
			this.Paint += new System.Windows.Forms.PaintEventHandler(this.doPaint);

		}
		#endregion

		//When start is clicked...
		private void menuItem1_Click(object sender, System.EventArgs e)
		{
			//Get input from text boxes and add them up in ms to make a big
			//number.
			if (!timer.Enabled)
			{
				// Options holds Reset and Back, so disabling it keeps both out of reach while
				// counting.
				menuItem2.Enabled = false;
				tbHrs.Enabled = false;
				tbMins.Enabled = false;
				tbSecs.Enabled = false;
	
				// Empty boxes become "00" so the conversions below have a number to parse instead
				// of an empty string.
				if (tbHrs.Text == "")
					tbHrs.Text = "00";
				if (tbMins.Text == "")
					tbMins.Text = "00";
				if (tbSecs.Text == "")
					tbSecs.Text = "00";

				// Example: 0 hours, 1 minute and 30 seconds give 0 + 60000 + 30000 = 90000
				// milliseconds.
				Int64 hrs = Convert.ToInt64(tbHrs.Text) * 3600000;
				Int64 mins = Convert.ToInt64(tbMins.Text) * 60000;
				Int64 secs = Convert.ToInt64(tbSecs.Text) * 1000;

				// This is recomputed on every Start, including a resume, but the boxes are
				// disabled during a pause, so the total does not change.
				countDownSetTime = hrs + mins + secs;
				menuItem1.Text = "Pause";

				// A resume takes a fresh reading, so elapsedTime restarts from zero and the paused
				// interval is not counted.
				initialTime = getTime.timeNow;
				timer.Enabled = true;
			}
			else
			{
				// The current run's elapsed time is banked before the timer stops; the next Start
				// measures from a new initialTime.
				pausedElapsedTime = pausedElapsedTime + elapsedTime;
				timer.Enabled = false;
				// Setting this keeps the last remaining time drawn while paused.
				firstTime = true;
				menuItem2.Enabled = true;
				menuItem1.Text = "Start";
			}
		}

		//This does all the calculations to display the time left.
		private void displayTime()
		{
			// Remaining time is the set total minus the banked time and the current run's time.
			resultTime = countDownSetTime - (elapsedTime + pausedElapsedTime);
			// At or below zero the countdown ends. The accumulators are cleared and resultTime is
			// set to 0, so the display shows all zeros and the next Start begins fresh.
			if (resultTime <= 0)
			{
				timer.Enabled = false;
				alarmSound.Play();
				menuItem2.Enabled = true;
				menuItem1.Text = "Start";
				tbHrs.Enabled = true;
				tbMins.Enabled = true;
				tbSecs.Enabled = true;
				// Focus goes back to the seconds box so a new value can be typed at once.
				tbSecs.Focus();
				resultTime = 0;
				pausedElapsedTime = 0;
				elapsedTime = 0;
				firstTime = true;
			}

			// Worked example: resultTime 3723456 gives hours 1, remainder 123456 gives minutes 2,
			// remainder 3456 gives seconds 3, and 456 milliseconds.
			hours = resultTime/3600000;
			minutes = (resultTime%3600000)/60000;
			seconds = ((resultTime%3600000)%60000)/1000;
			mseconds = ((resultTime%3600000)%60000)%1000;

			int ihours = Convert.ToInt32(hours);
			int iminutes = Convert.ToInt32(minutes);
			int iseconds = Convert.ToInt32(seconds);
			int imseconds = Convert.ToInt32(mseconds);

			shours = Convert.ToString(ihours);
			sminutes = Convert.ToString(iminutes);
			sseconds = Convert.ToString(iseconds);
			smseconds = Convert.ToString(imseconds);
			// Padding makes each string fit the fixed number of digit slots doPaint reads, e.g. 1
			// becomes "01".
			if (shours.Length < 2)
				shours = "0" + shours;
			if (sminutes.Length < 2)
				sminutes = "0" + sminutes;
			if (sseconds.Length < 2)
				sseconds = "0" + sseconds;
			// Milliseconds need three characters: 45 becomes "045" and 7 becomes "007".
			if (smseconds.Length < 3)
				if (smseconds.Length == 2)
					smseconds = "0" + smseconds;
				else
					smseconds = "00" + smseconds;

		}

		/// <summary>
		/// Each tick recomputes elapsed time from the last Start reading rather than adding an
		/// increment. Invalidate then triggers doPaint with the new strings.
		/// </summary>
		private void doTick(object sender, System.EventArgs e)
		{
			finalTime = getTime.timeNow;
			// displayTime subtracts this result from a total in milliseconds, so the result is
			// taken as milliseconds.
			elapsedTime = getTime.timeDifference(initialTime, finalTime);
			displayTime();
			this.Invalidate();
		}

		private void menuItem3_Click(object sender, System.EventArgs e)
		{
			// Close is reachable only while stopped, because the Options menu is disabled during
			// counting.
			this.Close();
		}

		private void menuItem4_Click(object sender, System.EventArgs e)
		{
			// The timer is not stopped here, because this item can only be clicked while the timer
			// is already stopped.
			pausedElapsedTime = 0;
			elapsedTime = 0;
			firstTime = true;
			tbHrs.Enabled = true;
			tbMins.Enabled = true;
			tbSecs.Enabled = true;
			tbSecs.Focus();
			// With the counters cleared, displayTime shows the whole of the last Start's total
			// again.
			displayTime();
			this.Invalidate();
		}

		//We overrided OnPaintBackground so that the background is not drawn - it
		//is already in the Paint method.
		protected override void OnPaintBackground(System.Windows.Forms.PaintEventArgs prevent)
		{
		}

		//This is the method that paints the backround, and all the numbers. 
		private void doPaint(object sender, System.Windows.Forms.PaintEventArgs e)
		{
			// The buffer is made lazily here because the client size is known once the form is
			// showing.
			if (backBuffer == null)
				backBuffer = new Bitmap(this.ClientSize.Width, this.ClientSize.Height);

			//The following draws everything to the backbuffer...
			Graphics gg = Graphics.FromImage(backBuffer);
			// The try/finally disposes the Graphics object made from the buffer even if drawing
			// throws.
			try
			{
				gg.Clear(Color.White);
				gg.DrawImage(background, 0 , 0);

				//If the timer is enabled or this is the first paint...
				if (timer.Enabled == true || firstTime == true)
				{
					//Cycle through the string to get the numbers...
					for (int i = 0; i < 2; i++)
					{
						// Each character is matched to its image; any other character hits the
						// default case and leaves that slot showing only the background.
						string compareString = shours.Substring(i, 1);
						switch (compareString)
						{
							case "0":
								gg.DrawImage(zero, x + (i * dist), y);
								break;
							case "1":
								gg.DrawImage(one, x + (i * dist), y);
								break;
							case "2":
								gg.DrawImage(two, x + (i * dist), y);
								break;
							case "3":
								gg.DrawImage(three, x + (i * dist), y);
								break;
							case "4":
								gg.DrawImage(four, x + (i * dist), y);
								break;
							case "5":
								gg.DrawImage(five, x + (i * dist), y);
								break;
							case "6":
								gg.DrawImage(six, x + (i * dist), y);
								break;
							case "7":
								gg.DrawImage(seven, x + (i * dist), y);
								break;
							case "8":
								gg.DrawImage(eight, x + (i * dist), y);
								break;
							case "9":
								gg.DrawImage(nine, x + (i * dist), y);
								break;
							default:
								break;
						}
					}

					// Minutes use the same digit spacing as hours, shifted 60 pixels right.
					for (int j = 0; j < 2; j++)
					{
						string compareString1 = sminutes.Substring(j, 1);
						switch (compareString1)
						{
							case "0":
								gg.DrawImage(zero, x + 60 + (j * dist), y);
								break;
							case "1":
								gg.DrawImage(one, x + 60 + (j * dist), y);
								break;
							case "2":
								gg.DrawImage(two, x + 60 + (j * dist), y);
								break;
							case "3":
								gg.DrawImage(three, x + 60 + (j * dist), y);
								break;
							case "4":
								gg.DrawImage(four, x + 60 + (j * dist), y);
								break;
							case "5":
								gg.DrawImage(five, x + 60 + (j * dist), y);
								break;
							case "6":
								gg.DrawImage(six, x + 60 + (j * dist), y);
								break;
							case "7":
								gg.DrawImage(seven, x + 60 + (j * dist), y);
								break;
							case "8":
								gg.DrawImage(eight, x + 60 + (j * dist), y);
								break;
							case "9":
								gg.DrawImage(nine, x + 60 + (j * dist), y);
								break;
							default:
								break;
						}
					}

					// Seconds are shifted 120 pixels right of x.
					for (int k = 0; k < 2; k++)
					{
						string compareString2 = sseconds.Substring(k, 1);
						switch (compareString2)
						{
							case "0":
								gg.DrawImage(zero, x + 120 + (k * dist), y);
								break;
							case "1":
								gg.DrawImage(one, x + 120 + (k * dist), y);
								break;
							case "2":
								gg.DrawImage(two, x + 120 + (k * dist), y);
								break;
							case "3":
								gg.DrawImage(three, x + 120 + (k * dist), y);
								break;
							case "4":
								gg.DrawImage(four, x + 120 + (k * dist), y);
								break;
							case "5":
								gg.DrawImage(five, x + 120 + (k * dist), y);
								break;
							case "6":
								gg.DrawImage(six, x + 120 + (k * dist), y);
								break;
							case "7":
								gg.DrawImage(seven, x + 120 + (k * dist), y);
								break;
							case "8":
								gg.DrawImage(eight, x + 120 + (k * dist), y);
								break;
							case "9":
								gg.DrawImage(nine, x + 120 + (k * dist), y);
								break;
							default:
								break;
						}
					}

					// Milliseconds use the smaller images, msx right of x and msy below y.
					for (int m = 0; m < 3; m++)
					{
						string compareString3 = smseconds.Substring(m, 1);
						switch (compareString3)
						{
							case "0":
								gg.DrawImage(mszero, x + msx + (m * dist), y + msy);
								break;
							case "1":
								gg.DrawImage(msone, x + msx + (m * dist), y + msy);
								break;
							case "2":
								gg.DrawImage(mstwo, x + msx + (m * dist), y + msy);
								break;
							case "3":
								gg.DrawImage(msthree, x + msx + (m * dist), y + msy);
								break;
							case "4":
								gg.DrawImage(msfour, x + msx + (m * dist), y + msy);
								break;
							case "5":
								gg.DrawImage(msfive, x + msx + (m * dist), y + msy);
								break;
							case "6":
								gg.DrawImage(mssix, x + msx + (m * dist), y + msy);
								break;
							case "7":
								gg.DrawImage(msseven, x + msx + (m * dist), y + msy);
								break;
							case "8":
								gg.DrawImage(mseight, x + msx + (m * dist), y + msy);
								break;
							case "9":
								gg.DrawImage(msnine, x + msx + (m * dist), y + msy);
								break;
							default:
								break;
						}
					}

					// The colons sit between the digit groups, at x + 40 and x + 100.
					gg.DrawImage(colon, x + 40, y);
					gg.DrawImage(colon, x + 100, y);
					// Cleared only while running, so later paints while stopped still show the last
					// remaining time.
					firstTime = !timer.Enabled;
				}
			}
			finally
			{
				// The drawing into the buffer is finished before it is copied to the screen in one
				// call.
				if (gg != null)
					gg.Dispose();
			}
			//The following were getting everything to the screen...
			e.Graphics.DrawImage(backBuffer, 0, 0);
		}
	}
}
