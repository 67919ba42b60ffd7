using System.Drawing;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;
using StopWatch;
using Xunit;

// The forms keep their state in private fields and act in private menu handlers, as Form1 and the
// user reach them; the tests call those handlers and read the fields.
public class StopWatchTests
{
	static object Field(object o, string name)
	{
		return o.GetType().GetField(name, BindingFlags.NonPublic | BindingFlags.Instance).GetValue(o);
	}

	static void Call(object o, string name, params object[] args)
	{
		o.GetType().GetMethod(name, BindingFlags.NonPublic | BindingFlags.Instance).Invoke(o, args.Length > 0 ? args : new object[] { o, System.EventArgs.Empty });
	}

	// Paints the form as a paint message does and tells whether anything but the background was
	// drawn, by comparing with the background drawn alone the same way.
	static bool PaintShowsDigits(Form f)
	{
		var size = f.ClientSize;
		using (Bitmap screen = new Bitmap(size.Width, size.Height), alone = new Bitmap(size.Width, size.Height))
		{
			using (Graphics g = Graphics.FromImage(screen))
				Call(f, "doPaint", f, new PaintEventArgs(g, f.ClientRectangle));
			using (Graphics g = Graphics.FromImage(alone))
			{
				g.Clear(Color.White);
				g.DrawImage((Image)Field(f, "background"), 0, 0);
			}
			for (int x = 0; x < size.Width; x++)
				for (int y = 0; y < size.Height; y++)
					if (screen.GetPixel(x, y) != alone.GetPixel(x, y))
						return true;
		}
		return false;
	}

	[Fact]
	public void MainTimerStartsPausesShowingItsTotalAndResets()
	{
		using (var f = new Form1())
		{
			Call(f, "menuItem1_Click");                       // Start
			Thread.Sleep(120);
			Call(f, "doTick");
			PaintShowsDigits(f);                              // a running paint
			Call(f, "menuItem1_Click");                       // Pause banks the run
			Assert.True(PaintShowsDigits(f));                 // and the paint after it keeps the time
			Assert.True(PaintShowsDigits(f));                 // so does every later one
			long banked = (long)Field(f, "pausedElapsedTime");
			Assert.InRange(banked, 100, 2000);
			Assert.Equal("Start", ((MenuItem)Field(f, "menuItem1")).Text);
			Call(f, "menuItem1_Click");                       // Start again continues from the bank
			Thread.Sleep(20);
			Call(f, "doTick");
			Assert.True((long)Field(f, "resultTime") > banked);
			Call(f, "menuItem1_Click");
			Call(f, "menuItem4_Click");                       // Reset
			Assert.Equal(0L, (long)Field(f, "resultTime"));
			Assert.Equal("000", Field(f, "smseconds"));
		}
	}

	[Fact]
	public void HiResTimerMeasuresMilliseconds()
	{
		var t = new HiResTimer();
		long start = t.timeNow;
		Thread.Sleep(100);
		Assert.InRange(t.timeDifference(start, t.timeNow), 95, 1000);
	}

	[Fact]
	public void CountdownPausesShowingTheTimeAndRunsDownToZeroAndStops()
	{
		using (var c = new Countdown())
		{
			((TextBox)Field(c, "tbSecs")).Text = "01";
			Call(c, "menuItem1_Click");
			Assert.Equal(1000L, (long)Field(c, "countDownSetTime"));
			Call(c, "doTick");
			PaintShowsDigits(c);
			Call(c, "menuItem1_Click");                       // Pause
			Assert.True(PaintShowsDigits(c));
			Assert.True(PaintShowsDigits(c));
			Call(c, "menuItem1_Click");                       // Start again
			Thread.Sleep(1100);
			Call(c, "doTick");                                // reaches zero: alarm, timer off
			Assert.False(((System.Windows.Forms.Timer)Field(c, "timer")).Enabled);
			Assert.Equal("Start", ((MenuItem)Field(c, "menuItem1")).Text);
			Assert.True(((TextBox)Field(c, "tbSecs")).Enabled);
			Assert.Equal("000000000", "" + Field(c, "shours") + Field(c, "sminutes") + Field(c, "sseconds") + Field(c, "smseconds"));
		}
	}

	[Fact]
	public void LapTimerRecordsEachLapKeyOncePerRun()
	{
		using (var m = new Multiple())
		{
			Call(m, "menuItem1_Click");
			Thread.Sleep(30);
			Call(m, "keyDown", m, new KeyEventArgs(Keys.D2));
			Call(m, "doTick");
			string lap = ((Label)Field(m, "lbStop2")).Text;
			Assert.Matches(@"^00:00:00\.\d\d\d$", lap);
			Thread.Sleep(30);
			Call(m, "doTick");                                // key still held: slot 2 is kept
			Assert.Equal(lap, ((Label)Field(m, "lbStop2")).Text);
			Assert.Equal("00:00:00:000", ((Label)Field(m, "lbStop1")).Text);
			Call(m, "menuItem1_Click");                       // Stop frees the slots
			Assert.True((bool)Field(m, "unusedKey2"));
			PaintShowsDigits(m);
			Assert.True(PaintShowsDigits(m));                 // a later paint still shows the time
		}
	}

	[Fact]
	public void AboutShowsItsPictureAndExitClosesTheStopwatch()
	{
		using (var a = new About())
			Assert.NotNull(((PictureBox)Field(a, "pictureBox1")).Image);
		var f = new Form1();
		f.Show();
		Call(f, "menuItem3_Click");
		Assert.True(f.IsDisposed);
	}
}
