/*
 * Runs a lap timer form that shows the running time as bitmap digits and lets keys 1 to 4 each
 * capture one lap into its own label. The form timer's Tick reads the clock, derives zero-padded
 * hour, minute, second and millisecond strings, polls the held key, then invalidates so doPaint
 * redraws. Those strings are the shared state: displayTime writes them, while doPaint and
 * checkKeys only read them. Start must run before ticks do anything useful, because it records the
 * starting clock value that every tick measures from.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using System.Reflection;
namespace StopWatch
{
    public class Multiple : Form
    {
        private MainMenu mainMenu1;
        private MenuItem menuItem1;
        private MenuItem menuItem2;
        private MenuItem menuItem3;
        private Label lbStop1;
        private Label lbStop3;
        private Label lbStop4;
        private Label lbStop2;
        private MenuItem menuItem4;
        /// <summary>
        /// Drives each update; it is enabled only between Start and Stop, and several methods use
        /// its Enabled flag as the running state.
        /// </summary>
        private Timer timer;
        private Image background = null;
        private Image one = null;
        private Image two = null;
        private Image three = null;
        private Image four = null;
        private Image five = null;
        private Image six = null;
        private Image seven = null;
        private Image eight = null;
        private Image nine = null;
        private Image zero = null;
        private Image colon = null;
        /// <summary>
        /// Millisecond digits use this separate image set and are drawn on a second row, offset by
        /// msx and msy.
        /// </summary>
        private Image msone = null;
        private Image mstwo = null;
        private Image msthree = null;
        private Image msfour = null;
        private Image msfive = null;
        private Image mssix = null;
        private Image msseven = null;
        private Image mseight = null;
        private Image msnine = null;
        private Image mszero = null;
        /// <summary>
        /// Off-screen image that the whole face is composed on before one copy to the screen; it is
        /// created lazily at the first paint.
        /// </summary>
        private Bitmap backBuffer = null;
        /// <summary>
        /// Split parts of the total; integer division is done on long values first, so these always
        /// hold whole numbers.
        /// </summary>
        private double hours = 0;
        private double seconds = 0;
        private double minutes = 0;
        private double mseconds = 0;
        /// <summary>
        /// Clock value taken at Start; each tick measures from it through getTime.timeDifference.
        /// </summary>
        private long initialTime = 0;
        private long finalTime = 0;
        private long elapsedTime = 0;
        /// <summary>
        /// Added to elapsedTime in displayTime; the shown code only ever sets it back to zero.
        /// </summary>
        private long pausedElapsedTime = 0;
        private long resultTime = 0;
        private HiResTimer getTime = new HiResTimer();
        /// <summary>
        /// Padded display strings shared by doPaint and checkKeys; they keep their last values
        /// after Stop, so the face keeps showing the final time.
        /// </summary>
        private string shours = "00";
        private string sminutes = "00";
        private string sseconds = "00";
        private string smseconds = "000";
        /// <summary>
        /// Top-left position of the first hour digit; the other groups are placed at fixed offsets
        /// from it.
        /// </summary>
        private int x = 8;
        private int y = 127;
        private int msx = 50;
        private int msy = 30;
        /// <summary>
        /// Horizontal step between neighbouring digits within one group.
        /// </summary>
        private int dist = 17;
        /// <summary>
        /// Lets the very first paint draw zeros before the timer has ever run. doPaint clears it
        /// once it has drawn while the timer is running.
        /// </summary>
        private bool firstTime = true;
        /// <summary>
        /// One flag per lap slot; each one lets its key fill its label only once per run, until
        /// Stop or Reset sets it back to true.
        /// </summary>
        private bool unusedKey1 = true;
        private bool unusedKey2 = true;
        private bool unusedKey3 = true;
        private bool unusedKey4 = true;
        /// <summary>
        /// The key currently held down, or null; checkKeys polls it on each tick instead of acting
        /// inside the key event.
        /// </summary>
        private KeyEventArgs keyArgs = null;
        public Multiple()
        {
            InitializeComponent();
            // The bitmaps are embedded resources looked up by manifest name; a missing name gives
            // a null stream and the Bitmap constructor fails.
            Assembly asm = Assembly.GetExecutingAssembly();
            background = new Bitmap(asm.GetManifestResourceStream("StopWatch.LapTimer.gif"));
            one = new Bitmap(asm.GetManifestResourceStream("StopWatch.G1.gif"));
            two = new Bitmap(asm.GetManifestResourceStream("StopWatch.G2.gif"));
            three = new Bitmap(asm.GetManifestResourceStream("StopWatch.G3.gif"));
            four = new Bitmap(asm.GetManifestResourceStream("StopWatch.G4.gif"));
            five = new Bitmap(asm.GetManifestResourceStream("StopWatch.G5.gif"));
            six = new Bitmap(asm.GetManifestResourceStream("StopWatch.G6.gif"));
            seven = new Bitmap(asm.GetManifestResourceStream("StopWatch.G7.gif"));
            eight = new Bitmap(asm.GetManifestResourceStream("StopWatch.G8.gif"));
            nine = new Bitmap(asm.GetManifestResourceStream("StopWatch.G9.gif"));
            zero = new Bitmap(asm.GetManifestResourceStream("StopWatch.G0.gif"));
            colon = new Bitmap(asm.GetManifestResourceStream("StopWatch.GColon.gif"));
            msone = new Bitmap(asm.GetManifestResourceStream("StopWatch.MSG1.gif"));
            mstwo = new Bitmap(asm.GetManifestResourceStream("StopWatch.MSG2.gif"));
            msthree = new Bitmap(asm.GetManifestResourceStream("StopWatch.MSG3.gif"));
            msfour = new Bitmap(asm.GetManifestResourceStream("StopWatch.MSG4.gif"));
            msfive = new Bitmap(asm.GetManifestResourceStream("StopWatch.MSG5.gif"));
            mssix = new Bitmap(asm.GetManifestResourceStream("StopWatch.MSG6.gif"));
            msseven = new Bitmap(asm.GetManifestResourceStream("StopWatch.MSG7.gif"));
            mseight = new Bitmap(asm.GetManifestResourceStream("StopWatch.MSG8.gif"));
            msnine = new Bitmap(asm.GetManifestResourceStream("StopWatch.MSG9.gif"));
            mszero = new Bitmap(asm.GetManifestResourceStream("StopWatch.MSG0.gif"));
        }
        protected override void Dispose(bool disposing)
        {
            base.Dispose(disposing);
        }
        private void InitializeComponent()
        {
            this.mainMenu1 = new System.Windows.Forms.MainMenu();
            this.menuItem1 = new System.Windows.Forms.MenuItem();
            this.menuItem2 = new System.Windows.Forms.MenuItem();
            this.menuItem4 = new System.Windows.Forms.MenuItem();
            this.menuItem3 = new System.Windows.Forms.MenuItem();
            this.timer = new System.Windows.Forms.Timer();
            this.lbStop1 = new System.Windows.Forms.Label();
            this.lbStop3 = new System.Windows.Forms.Label();
            this.lbStop4 = new System.Windows.Forms.Label();
            this.lbStop2 = new System.Windows.Forms.Label();
            this.mainMenu1.MenuItems.Add(this.menuItem1);
            this.mainMenu1.MenuItems.Add(this.menuItem2);
            this.menuItem1.Text = "Start";
            this.menuItem1.Click += new System.EventHandler(this.menuItem1_Click);
            this.menuItem2.MenuItems.Add(this.menuItem4);
            this.menuItem2.MenuItems.Add(this.menuItem3);
            this.menuItem2.Text = "Options";
            this.menuItem4.Text = "Reset";
            this.menuItem4.Click += new System.EventHandler(this.menuItem4_Click);
            this.menuItem3.Text = "Back";
            this.menuItem3.Click += new System.EventHandler(this.menuItem3_Click);
            this.timer.Tick += new System.EventHandler(this.doTick);
            this.lbStop1.Font = new System.Drawing.Font("Nina", 9F, System.Drawing.FontStyle.Regular);
            this.lbStop1.Location = new System.Drawing.Point(43, 39);
            this.lbStop1.Size = new System.Drawing.Size(90, 16);
            this.lbStop1.Text = "00:00:00:000";
            this.lbStop1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            this.lbStop3.Font = new System.Drawing.Font("Nina", 9F, System.Drawing.FontStyle.Regular);
            this.lbStop3.Location = new System.Drawing.Point(43, 70);
            this.lbStop3.Size = new System.Drawing.Size(90, 16);
            this.lbStop3.Text = "00:00:00:000";
            this.lbStop3.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            this.lbStop4.Font = new System.Drawing.Font("Nina", 9F, System.Drawing.FontStyle.Regular);
            this.lbStop4.Location = new System.Drawing.Point(43, 85);
            this.lbStop4.Size = new System.Drawing.Size(90, 16);
            this.lbStop4.Text = "00:00:00:000";
            this.lbStop4.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            this.lbStop2.Font = new System.Drawing.Font("Nina", 9F, System.Drawing.FontStyle.Regular);
            this.lbStop2.Location = new System.Drawing.Point(43, 55);
            this.lbStop2.Size = new System.Drawing.Size(90, 16);
            this.lbStop2.Text = "00:00:00:000";
            this.lbStop2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            this.Controls.Add(this.lbStop2);
            this.Controls.Add(this.lbStop4);
            this.Controls.Add(this.lbStop3);
            this.Controls.Add(this.lbStop1);
            this.Menu = this.mainMenu1;
            this.Text = "Lap Timer";
            this.KeyDown += new KeyEventHandler(keyDown);
            this.KeyUp += new KeyEventHandler(keyUp);
            this.Paint += new PaintEventHandler(doPaint);
        }
        private void doTick(object sender, EventArgs e)
        {
            finalTime = getTime.timeNow;
            // Time since Start, computed fresh on every tick, so ticks that arrive late do not add
            // up drift.
            elapsedTime = getTime.timeDifference(initialTime, finalTime);
            displayTime();
            checkKeys();
            Invalidate();
        }
        private void menuItem3_Click(object sender, EventArgs e)
        {
            Close();
        }
        /// <summary>
        /// Treats resultTime as milliseconds and splits it into padded strings. Example: 3723045
        /// gives 1 hour, then 123045 % 60000 gives 2 minutes, 3045 gives 3 seconds and 45
        /// milliseconds, so the strings are 01, 02, 03 and 045.
        /// </summary>
        private void displayTime()
        {
            resultTime = elapsedTime + pausedElapsedTime;
            hours = (resultTime / 3600000);
            minutes = (((resultTime % 3600000)) / (60000));
            seconds = (((resultTime % 3600000) % (60000)) / (1000));
            mseconds = (((resultTime % 3600000) % (60000)) % (1000));
            int intHours = Convert.ToInt32(hours);
            int intMinutes = Convert.ToInt32(minutes);
            int intSeconds = Convert.ToInt32(seconds);
            int intMseconds = Convert.ToInt32(mseconds);
            shours = Convert.ToString(intHours);
            sminutes = Convert.ToString(intMinutes);
            sseconds = Convert.ToString(intSeconds);
            smseconds = Convert.ToString(intMseconds);
            // Hours can grow past two characters (100 or more hours); doPaint then draws each
            // extra digit one step further right.
            if (shours.Length < 2)
                shours = "0" + shours;
            if (sminutes.Length < 2)
                sminutes = "0" + sminutes;
            if (sseconds.Length < 2)
                sseconds = "0" + sseconds;
            // Milliseconds are 0 to 999, so at most two zeros are needed to reach three
            // characters.
            if (smseconds.Length < 3)
            {
                if (smseconds.Length == 2)
                    smseconds = "0" + smseconds;
                else
                    smseconds = "00" + smseconds;
            }
        }
        private void menuItem1_Click(object sender, EventArgs e)
        {
            if (!timer.Enabled)
            {
                // Options (Reset and Back) is disabled while the timer runs and enabled again on
                // Stop.
                menuItem2.Enabled = false;
                menuItem1.Text = "Stop";
                lbStop1.Text = "00:00:00:000";
                lbStop2.Text = "00:00:00:000";
                lbStop3.Text = "00:00:00:000";
                lbStop4.Text = "00:00:00:000";
                // Start always counts from zero again; the previous run's total is not carried
                // over.
                initialTime = getTime.timeNow;
                timer.Enabled = true;
            }
            else
            {
                // Turning the timer off keeps doPaint drawing the last digits, because firstTime
                // is set back afterwards.
                timer.Enabled = false;
                // Only the counters are cleared here; the display strings stay as they are, so the
                // stopped face and the lap labels still show the last values.
                pausedElapsedTime = 0;
                elapsedTime = 0;
                firstTime = true;
                unusedKey1 = true;
                unusedKey2 = true;
                unusedKey3 = true;
                unusedKey4 = true;
                menuItem2.Enabled = true;
                menuItem1.Text = "Start";
            }
        }
        /// <summary>
        /// Lap capture happens at tick granularity: a key held across a tick is seen then, and a
        /// press released between two ticks is missed.
        /// </summary>
        private void checkKeys()
        {
            // Keys are ignored while stopped, so laps cannot be written after Stop.
            if ((keyArgs != null) && (timer.Enabled))
            {
                Keys key = keyArgs.KeyCode;
                switch (key)
                {
                    case (Keys.D1):
                        if (unusedKey1)
                        {
                            // Uses the strings from the current tick's displayTime, which runs
                            // just before checkKeys in doTick.
                            lbStop1.Text = "" + shours + ":" + sminutes + ":" + sseconds + "." + smseconds;
                            unusedKey1 = false;
                        }
                        break;
                    case (Keys.D2):
                        if (unusedKey2)
                        {
                            lbStop2.Text = "" + shours + ":" + sminutes + ":" + sseconds + "." + smseconds;
                            unusedKey2 = false;
                        }
                        break;
                    case (Keys.D3):
                        if (unusedKey3)
                        {
                            lbStop3.Text = "" + shours + ":" + sminutes + ":" + sseconds + "." + smseconds;
                            unusedKey3 = false;
                        }
                        break;
                    case (Keys.D4):
                        if (unusedKey4)
                        {
                            lbStop4.Text = "" + shours + ":" + sminutes + ":" + sseconds + "." + smseconds;
                            unusedKey4 = false;
                        }
                        break;
                }
            }
        }
        /// <summary>
        /// Left empty so the background is not erased before each paint; doPaint covers the client
        /// area from the back buffer anyway, which avoids flicker.
        /// </summary>
        protected override void OnPaintBackground(PaintEventArgs prevent)
        {
        }
        /// <summary>
        /// Clears laps and counters while stopped; calling displayTime with a zero total rebuilds
        /// the strings as 00, 00, 00 and 000, and firstTime lets the repaint draw them.
        /// </summary>
        private void menuItem4_Click(object sender, EventArgs e)
        {
            pausedElapsedTime = 0;
            elapsedTime = 0;
            firstTime = true;
            lbStop1.Text = "00:00:00:000";
            lbStop2.Text = "00:00:00:000";
            lbStop3.Text = "00:00:00:000";
            lbStop4.Text = "00:00:00:000";
            unusedKey1 = true;
            unusedKey2 = true;
            unusedKey3 = true;
            unusedKey4 = true;
            displayTime();
            Invalidate();
        }
        /// <summary>
        /// Composes the background, digits and colons into backBuffer and copies it to the screen
        /// in one step. When the timer is stopped and firstTime is false, only the background is
        /// drawn.
        /// </summary>
        private void doPaint(object sender, PaintEventArgs e)
        {
            // The buffer keeps the client size from the first paint and is not recreated if the
            // form is resized later.
            if (backBuffer == null)
                backBuffer = new Bitmap(ClientSize.Width, ClientSize.Height);
            using (Graphics gBackBuffer = Graphics.FromImage(backBuffer))
            {
                gBackBuffer.Clear(Color.White);
                gBackBuffer.DrawImage(background, 0, 0);
                // While the timer is stopped, firstTime stays set, so the digits are drawn on
                // every paint.
                if (timer.Enabled || firstTime)
                {
                    // Each character picks the matching glyph. Example: the second hour digit goes
                    // to x + 1 * 17 = 25 at y 127.
                    for (int n = 0; n < shours.Length; n++)
                    {
                        string numberOne = shours.Substring(n, 1);
                        switch (numberOne)
                        {
                            case "0":
                                gBackBuffer.DrawImage(zero, (x + (n * dist)), y);
                                break;
                            case "1":
                                gBackBuffer.DrawImage(one, (x + (n * dist)), y);
                                break;
                            case "2":
                                gBackBuffer.DrawImage(two, (x + (n * dist)), y);
                                break;
                            case "3":
                                gBackBuffer.DrawImage(three, (x + (n * dist)), y);
                                break;
                            case "4":
                                gBackBuffer.DrawImage(four, (x + (n * dist)), y);
                                break;
                            case "5":
                                gBackBuffer.DrawImage(five, (x + (n * dist)), y);
                                break;
                            case "6":
                                gBackBuffer.DrawImage(six, (x + (n * dist)), y);
                                break;
                            case "7":
                                gBackBuffer.DrawImage(seven, (x + (n * dist)), y);
                                break;
                            case "8":
                                gBackBuffer.DrawImage(eight, (x + (n * dist)), y);
                                break;
                            case "9":
                                gBackBuffer.DrawImage(nine, (x + (n * dist)), y);
                                break;
                        }
                    }
                    // Minutes start 60 pixels right of the hours, so the second minute digit lands
                    // at 8 + 60 + 17 = 85.
                    for (int n = 0; n < sminutes.Length; n++)
                    {
                        string numberTwo = sminutes.Substring(n, 1);
                        switch (numberTwo)
                        {
                            case "0":
                                gBackBuffer.DrawImage(zero, x + 60 + (n * dist), y);
                                break;
                            case "1":
                                gBackBuffer.DrawImage(one, x + 60 + (n * dist), y);
                                break;
                            case "2":
                                gBackBuffer.DrawImage(two, x + 60 + (n * dist), y);
                                break;
                            case "3":
                                gBackBuffer.DrawImage(three, x + 60 + (n * dist), y);
                                break;
                            case "4":
                                gBackBuffer.DrawImage(four, x + 60 + (n * dist), y);
                                break;
                            case "5":
                                gBackBuffer.DrawImage(five, x + 60 + (n * dist), y);
                                break;
                            case "6":
                                gBackBuffer.DrawImage(six, x + 60 + (n * dist), y);
                                break;
                            case "7":
                                gBackBuffer.DrawImage(seven, x + 60 + (n * dist), y);
                                break;
                            case "8":
                                gBackBuffer.DrawImage(eight, x + 60 + (n * dist), y);
                                break;
                            case "9":
                                gBackBuffer.DrawImage(nine, x + 60 + (n * dist), y);
                                break;
                        }

                    }
                    for (int n = 0; n < sseconds.Length; n++)
                    {
                        string numberThree = sseconds.Substring(n, 1);
                        switch (numberThree)
                        {
                            case "0":
                                gBackBuffer.DrawImage(zero, x + 120 + (n * dist), y);
                                break;
                            case "1":
                                gBackBuffer.DrawImage(one, x + 120 + (n * dist), y);
                                break;
                            case "2":
                                gBackBuffer.DrawImage(two, x + 120 + (n * dist), y);
                                break;
                            case "3":
                                gBackBuffer.DrawImage(three, x + 120 + (n * dist), y);
                                break;
                            case "4":
                                gBackBuffer.DrawImage(four, x + 120 + (n * dist), y);
                                break;
                            case "5":
                                gBackBuffer.DrawImage(five, x + 120 + (n * dist), y);
                                break;
                            case "6":
                                gBackBuffer.DrawImage(six, x + 120 + (n * dist), y);
                                break;
                            case "7":
                                gBackBuffer.DrawImage(seven, x + 120 + (n * dist), y);
                                break;
                            case "8":
                                gBackBuffer.DrawImage(eight, x + 120 + (n * dist), y);
                                break;
                            case "9":
                                gBackBuffer.DrawImage(nine, x + 120 + (n * dist), y);
                                break;
                        }
                    }
                    // Example: the first millisecond digit is drawn at 8 + 50 = 58, 127 + 30 =
                    // 157.
                    for (int n = 0; n < smseconds.Length; n++)
                    {
                        string numberFour = smseconds.Substring(n, 1);
                        switch (numberFour)
                        {
                            case "0":
                                gBackBuffer.DrawImage(mszero, x + msx + (n * dist), y + msy);
                                break;
                            case "1":
                                gBackBuffer.DrawImage(msone, x + msx + (n * dist), y + msy);
                                break;
                            case "2":
                                gBackBuffer.DrawImage(mstwo, x + msx + (n * dist), y + msy);
                                break;
                            case "3":
                                gBackBuffer.DrawImage(msthree, x + msx + (n * dist), y + msy);
                                break;
                            case "4":
                                gBackBuffer.DrawImage(msfour, x + msx + (n * dist), y + msy);
                                break;
                            case "5":
                                gBackBuffer.DrawImage(msfive, x + msx + (n * dist), y + msy);
                                break;
                            case "6":
                                gBackBuffer.DrawImage(mssix, x + msx + (n * dist), y + msy);
                                break;
                            case "7":
                                gBackBuffer.DrawImage(msseven, x + msx + (n * dist), y + msy);
                                break;
                            case "8":
                                gBackBuffer.DrawImage(mseight, x + msx + (n * dist), y + msy);
                                break;
                            case "9":
                                gBackBuffer.DrawImage(msnine, x + msx + (n * dist), y + msy);
                                break;
                        }
                    }
                    // Colons sit between the groups at x + 40 and x + 100; seconds and
                    // milliseconds have no separator drawn.
                    gBackBuffer.DrawImage(colon, x + 40, y);
                    gBackBuffer.DrawImage(colon, x + 100, y);
                    // While running this clears the flag, so a later paint draws digits only
                    // through timer.Enabled.
                    firstTime = !timer.Enabled;
                }
            }
            // A single copy of the finished buffer to the screen.
            e.Graphics.DrawImage(backBuffer, 0, 0);
        }
        /// <summary>
        /// Stores the latest key; a new press replaces the previous one.
        /// </summary>
        private void keyDown(object sender, KeyEventArgs e)
        {
            keyArgs = e;
        }
        /// <summary>
        /// Any key release clears the stored key, even if a different key is still held down.
        /// </summary>
        private void keyUp(object sender, KeyEventArgs e)
        {
            keyArgs = null;
        }
    }
}
