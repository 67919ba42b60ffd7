/*
 * The tests write seven day files into a fresh temp folder, point MainForm.sApPath at it and load
 * the channels. The local hour is pinned through TZ, and nCurDT and nCurDay are refreshed to
 * match, so the selection rules see a known time. Choose drives each modal window that ShowChannel
 * opens from a WinForms timer, because ShowChannel blocks until those windows close. The later
 * tests call ViewForm.ShowDay directly on the static MainForm.f3 and ViewForm.CurSel.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Reflection;
using System.Windows.Forms;
using Xunit;

namespace SmartDeviceTest.Tests
{
	// The listing jobs through MainForm.ShowChannel (the start screen's choice) and ViewForm. The clock is
	// set through TZ (a fixed Etc/GMT zone, from tzdata) so the time rules are tested at a known hour.
	public class SmartDeviceTestTests : IDisposable
	{
		/// <summary>
		/// A new folder for each test instance, removed in Dispose.
		/// </summary>
		readonly string dir = Path.Combine(Path.GetTempPath(), "tv-" + Guid.NewGuid().ToString("N"));
		/// <summary>
		/// {0} fills channel One and {1} channel Two. Channel Three always has one 23:00 programme.
		/// </summary>
		const string Day = "<root><Channel><CName>One</CName>{0}</Channel><Channel><CName>Two</CName>{1}</Channel>" +
			"<Channel><CName>Three</CName><Item Time=\"23:00\" Prog=\"Late film\"/></Channel></root>";

		public SmartDeviceTestTests()
		{
			Directory.CreateDirectory(dir);
			MainForm.sApPath = dir + Path.DirectorySeparatorChar;
			// At 15:00, One's 13:00, 14:00 and 16:00 programmes make B (14:00) the one running.
			SetHour(15);
			for (int d = 0; d < 7; d++)
				Write((DayOfWeek)d, String.Format(Day, "<Item Time=\"13:00\" Prog=\"A\"/><Item Time=\"14:00\" Prog=\"B\" Info=\"About B\"/><Item Time=\"16:00\" Prog=\"C\"/>",
					"<Item Time=\"09:00\" Prog=\"Morning\"/>"));
			MainForm.LoadChannels();
		}

		public void Dispose()
		{
			// Clearing TZ and the cache returns later code to the machine's own zone.
			Environment.SetEnvironmentVariable("TZ", null);
			TimeZoneInfo.ClearCachedData();
			Directory.Delete(dir, true);
		}

		// Local time becomes hour:(minutes now).
		static void SetHour(int hour)
		{
			// Etc/GMT signs are reversed (Etc/GMT+5 is UTC-5), so a positive offset is written
			// with "-". The offset is wrapped into -12..14. For example, UTC 23 with hour 3 gives
			// -20, then +24 = 4, which is written as "Etc/GMT-4".
			int off = hour - DateTime.UtcNow.Hour;
			if (off < -12) off += 24;
			if (off > 14) off -= 24;
			Environment.SetEnvironmentVariable("TZ", "Etc/GMT" + (off > 0 ? "-" + off : off < 0 ? "+" + (-off) : ""));
			TimeZoneInfo.ClearCachedData();
			Assert.Equal(hour, DateTime.Now.Hour);
			// MainForm keeps its own copy of the time and day, so both are refreshed after the
			// zone changes.
			MainForm.nCurDT = DateTime.Now;
			MainForm.nCurDay = (int)MainForm.nCurDT.DayOfWeek;
		}

		void Write(DayOfWeek day, string xml) { File.WriteAllText(Path.Combine(dir, day + ".xml"), xml); }

		static void Call(object o, string name) { o.GetType().GetMethod(name, BindingFlags.Instance | BindingFlags.NonPublic).Invoke(o, new object[] { null, EventArgs.Empty }); }

		// Chooses the channel on the start screen; each modal window that opens goes to the next step.
		static void Choose(string channel, params Action<Form>[] steps)
		{
			int next = 0;
			List<Form> seen = new List<Form>();
			Timer t = new Timer();
			t.Interval = 100;
			t.Tick += delegate {
				// Only the newest open form is checked. A form that is modal, visible and not yet
				// handled receives the next step.
				Form top = Application.OpenForms.Count > 0 ? Application.OpenForms[Application.OpenForms.Count - 1] : null;
				if (top == null || !top.Modal || !top.Visible || seen.Contains(top) || next >= steps.Length) return;
				seen.Add(top);
				Action<Form> step = steps[next++];
				// BeginInvoke runs the step after this tick returns, inside the modal window's own
				// loop.
				top.BeginInvoke((MethodInvoker)delegate { step(top); });
			};
			t.Start();
			using (MainForm main = new MainForm())
			{
				main.Show();
				// ShowChannel returns only once every modal window is closed. The timer is
				// disposed even if it throws.
				try { main.ShowChannel(channel); } finally { t.Dispose(); }
			}
			// Fails if any step was never reached.
			Assert.Equal(steps.Length, next);
		}

		[Fact]
		public void ChoosingAChannelListsTodayWithTheRunningProgrammeSelected()
		{
			string title = null;
			Choose("One", f3 => { title = f3.Text; Call(f3, "menuItem1_Click"); });
			Assert.Equal("[" + DateTime.Now.DayOfWeek.ToString().Substring(0, 2) + "] One", title);
			Assert.Equal("14:00", ViewForm.CurSel.Time);
			Assert.Equal("B", ViewForm.CurSel.Text);
			Assert.Equal("One", ViewForm.CurSel.Channel);
		}

		[Fact]
		public void DoneClosesTheListing()
		{
			Choose("Two", f3 => Call(f3, "menuItem1_Click"));
			Assert.False(MainForm.f3.Visible);
		}

		[Fact]
		public void NextAndPreviousChannelWrapAround()
		{
			List<string> seen = new List<string>();
			Choose("Three", f3 => {
				// The tests use menuItem3 as next and menuItem4 as previous. Three wraps to One,
				// then One to Three (wrapping) and on to Two.
				Call(f3, "menuItem3_Click");
				seen.Add(MainForm.f3.sCurChannel + " " + ViewForm.CurSel.Text);
				Call(f3, "menuItem4_Click");
				Call(f3, "menuItem4_Click");
				seen.Add(MainForm.f3.sCurChannel + " " + ViewForm.CurSel.Text);
				Call(f3, "menuItem1_Click");
			});
			Assert.Equal(new[] { "One B", "Two Morning" }, seen);
		}

		[Fact]
		public void DetailsShowsTheInfoOfTheSelectedProgramme()
		{
			string info = null;
			Choose("One",
				f3 => { Call(f3, "menuItem1_Click_1"); Call(f3, "menuItem1_Click"); },
				details => { info = ((Details)details).Info; details.Close(); });
			Assert.Equal("About B", info);
		}

		[Fact]
		public void ADayFileThatDoesNotParseShowsTheErrorAndNoListing()
		{
			// An unquoted-looking time "9" and a missing closing root make today's file fail to
			// parse.
			Write(DateTime.Now.DayOfWeek, "<root><Channel><CName>One</CName><Item Time=\"9\" Prog=\"x\"/>");
			// The one modal window is the program's error message; the listing is closed unshown.
			Choose("One", box => box.Close());
			Assert.True(MainForm.f3.IsDisposed);
		}

		// Rules the jobs rest on.

		[Fact]
		public void AChannelWhoseFirstProgrammeIsLaterSelectsTheFirst()
		{
			MainForm.f3 = new ViewForm();
			// The stale index must be reset when the channel's only programme starts after now.
			ViewForm.nIndToSel = 5; // left by an earlier channel
			MainForm.f3.ShowDay("Three", 0);
			Assert.Equal(0, ViewForm.nIndToSel);
			Assert.Equal("Late film", ViewForm.CurSel.Text);
			MainForm.f3.Dispose();
		}

		[Fact]
		public void Before0600YesterdaysFileIsShownUpToTheProgrammeRunningNow()
		{
			// At 03:00, before 06:00, yesterday's file is the one used. Night (01:00) is running,
			// Dawn (05:00) is still to come, and Eve lies before it.
			SetHour(3);
			DayOfWeek yesterday = DateTime.Now.AddDays(-1).DayOfWeek;
			Write(yesterday, String.Format(Day, "<Item Time=\"22:00\" Prog=\"Eve\"/><Item Time=\"01:00\" Prog=\"Night\"/><Item Time=\"05:00\" Prog=\"Dawn\"/>", ""));
			Assert.Equal(yesterday.ToString(), ViewForm.GetCurDate());
			MainForm.f3 = new ViewForm();
			MainForm.f3.ShowDay("One", 0);
			Assert.Equal("Night", ViewForm.CurSel.Text);
			MainForm.f3.Dispose();
		}
	}
}
