/*
 * The tests run the feed reader's screens and classes on feed files under the test tree and on a
 * local Python web server, which is started once and shared through the static server and port
 * fields. Each test first deletes the data folders and list files, so it begins as a first start,
 * and it installs FeedsOnly so that every web request goes to loopback. Forms are driven through
 * private members by reflection, and dialogs that would block are closed from WinForms timers.
 * Because the data folder, the default proxy and the server are all shared, parallel test runs are
 * turned off for the assembly.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Net;
using System.Reflection;
using System.Windows.Forms;
using SmartRss;
using SmartRss.PodCast;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace SmartRss.Tests
{
	/// <summary>
	/// The program's jobs through mainFrm, Feeds2, RetrieveFeeds, OpmlBrowsingServices and ShowManager,
	/// on feed files the tests write and on the web stand-in (stubs/SmartRssWeb/server.py) they start.
	/// Run with MONO_IOMAP=all under xvfb-run.
	/// </summary>
	public class SmartRssTests : IDisposable
	{
		// The program keeps its data beside its exe (which the runner may shadow-copy).
		static readonly string Dir = SmartRssConfig.LoadConfigFromFile().DataPath;
		/// <summary>
		/// CodeBase gives the assembly's original location even when it is shadow-copied, so this
		/// reaches the test tree's stubs folder.
		/// </summary>
		static readonly string Web = Path.Combine(Path.GetDirectoryName(new Uri(typeof(SmartRssTests).Assembly.CodeBase).LocalPath), "..", "..", "stubs", "SmartRssWeb");
		/// <summary>
		/// Local copies of the server's news files. Feed() returns full paths into this folder, so
		/// those channels are read from disk.
		/// </summary>
		static readonly string Www = Path.Combine(Web, "www", "www.feeds.example", "news");
		static Process server;
		static int port;

		public SmartRssTests()
		{
			// File.Delete does not throw for a missing file, so a test that starts after another
			// test with no data still works.
			foreach (string d in new string[] { "Data", "Media" })
				if (Directory.Exists(Path.Combine(Dir, d))) Directory.Delete(Path.Combine(Dir, d), true);
			foreach (string f in new string[] { "SmartRss.xml", "SmartRss.opml", "PodcastShows.xml" })
				File.Delete(Path.Combine(Dir, f));
			// Nothing leaves this machine: every web request goes to the stand-in (or a closed port).
			WebRequest.DefaultWebProxy = new FeedsOnly();
		}

		public void Dispose() { }

		static void StartServer()
		{
			if (server != null) return;
			// The server's first stdout line is its port. Stdin is redirected and stays open while
			// this Process object lives.
			ProcessStartInfo psi = new ProcessStartInfo("python3", "\"" + Path.Combine(Web, "server.py") + "\" 0 --until-stdin-closes");
			psi.UseShellExecute = false;
			psi.RedirectStandardOutput = true;
			psi.RedirectStandardError = true;
			psi.RedirectStandardInput = true;
			server = Process.Start(psi);
			// Blocks until the server prints its port.
			port = int.Parse(server.StandardOutput.ReadLine());
			// Stderr is read asynchronously so a full pipe cannot block the server.
			server.ErrorDataReceived += delegate { };
			server.BeginErrorReadLine();
		}

		static object Call(object o, string name, params object[] args)
		{
			// Invoke returns the method's result. An overloaded name would make GetMethod throw
			// AmbiguousMatchException.
			return o.GetType().GetMethod(name, BindingFlags.NonPublic | BindingFlags.Instance | BindingFlags.Public).Invoke(o, args);
		}

		static T Get<T>(object o, string name)
		{
			return (T)o.GetType().GetField(name, BindingFlags.NonPublic | BindingFlags.Instance).GetValue(o);
		}

		/// <summary>What Menu → Exit does, short of ending the test runner's message loop.</summary>
		static void Close(mainFrm f)
		{
			// PauseAllJobs(false) must return true before the timers stop. The form is disposed
			// instead of going through Exit.
			Assert.True(Get<ShowManager>(f, "_showManager").PauseAllJobs(false));
			Call(f, "StopTimers");
			f.Dispose();
		}

		static SmartRssConfig Config()
		{
			// A fresh config is loaded each time, with DataPath forced to Dir so every object uses
			// the same folder.
			SmartRssConfig c = SmartRssConfig.LoadConfigFromFile();
			c.DataPath = Dir;
			return c;
		}

		static string Feed(string name) { return Path.GetFullPath(Path.Combine(Www, name)); }

		/// <summary>Adds the two local feeds as "Add channel → Type an Url" does (RetrieveFeeds, auto close).</summary>
		static Feeds2 AddLocalFeeds(SmartRssConfig c)
		{
			return AddLocalFeeds(c, null);
		}

		static Feeds2 AddLocalFeeds(SmartRssConfig c, ShowManager m)
		{
			Feeds2 feeds = new Feeds2(c, m);
			feeds.FromFile();
			ChannelLinkCollection links = new ChannelLinkCollection();
			foreach (string f in new string[] { "world.xml", "tech.rdf" })
			{
				ChannelLink l = new ChannelLink();
				l.ChannelUrl = Feed(f);
				links.Add(l);
			}
			// true makes the dialog close itself when retrieval ends, so ShowDialog returns
			// without any clicks.
			RetrieveFeeds rf = new RetrieveFeeds(c, Helper.GetResManager(), links, feeds, true);
			rf.ShowDialog();
			Assert.False(rf.HasError);
			return feeds;
		}

		[Fact]
		public void FirstStart_MakesFoldersAndEmptyList()
		{
			using (mainFrm f = new mainFrm())
			{
				// Constructing the main form alone creates both folders and an empty list file.
				Assert.True(Directory.Exists(Path.Combine(Dir, "Data")));
				Assert.True(Directory.Exists(Path.Combine(Dir, "Media")));
				Feeds2 feeds = new Feeds2(Config(), null);
				feeds.FromFile();
				Assert.Equal(0, feeds.Count);
				Assert.True(File.Exists(Path.Combine(Dir, "SmartRss.xml")));
			}
		}

		[Fact]
		public void AddLocalRssAndRdf_BrowseReadPageBack_NextStartKeepsReadState()
		{
			AddLocalFeeds(Config());
			mainFrm f = new mainFrm();
			f.Show();
			Application.DoEvents();
			CategoryView cats = Get<CategoryView>(f, "catView");
			// Both channels have no category, so there is one category.
			Assert.Equal(1, cats.Items.Count);
			// Return moves from the category to its feed list, then to the channel, then opens the
			// first item in the browser.
			Call(f, "catView_KeyDown", cats, new KeyEventArgs(Keys.Return));
			Call(f, "HandleFViewKeys", Keys.Return);
			Call(f, "HandleCViewKeys", Keys.Return);
			OpenNETCF.Windows.Forms.WebBrowser browser = Get<OpenNETCF.Windows.Forms.WebBrowser>(f, "browser");
			Assert.True(browser.Visible);
			Assert.Contains("Harbour reopens after storm", browser.DocumentPlainText);
			// Key 53 moves to the item with the podcast and key 50 goes back.
			Call(f, "keyFilter_KeyProc", 53);
			Assert.Contains("Weekly podcast", browser.DocumentPlainText);
			Call(f, "keyFilter_KeyProc", 50);
			Assert.Contains("Harbour", browser.DocumentPlainText);
			Call(f, "NavBack");
			Assert.True(Get<RssChannelView>(f, "cView").Visible);
			Close(f);

			Feeds2 again = new Feeds2(Config(), null);
			again.FromFile();
			ChannelLink news = again[again.Items.FindByUrl(Feed("world.xml"))];
			// Two of world.xml's 3 items were opened, leaving 1 new.
			Assert.Equal(1, news.NewItemCount);
			Assert.Equal(3, news.TotalItemCount);
			Assert.Equal("Un-Categorized", news.Category);

			// A damaged count in the list file: the next start still has both channels.
			string list = Path.Combine(Dir, "SmartRss.xml");
			// Only tech.rdf has 2 new items (two items, none read), so its count becomes a
			// non-number. Loading must still keep both channels.
			File.WriteAllText(list, File.ReadAllText(list).Replace("<newItemCount>2<", "<newItemCount>two<"));
			f = new mainFrm();
			f.Show();
			Application.DoEvents();
			Assert.Equal(2, Get<Feeds2>(f, "feeds2").Count);
			Close(f);
		}

		[Fact]
		public void MarkCategoryAsRead_ZeroesItsChannels()
		{
			AddLocalFeeds(Config());
			mainFrm f = new mainFrm();
			f.Show();
			Application.DoEvents();
			// The only category holds both channels. Marking it read zeroes the saved new count
			// and sets IsRead in the channel files.
			Call(f, "MarkSelectedCategoryAsRead");
			Feeds2 feeds = new Feeds2(Config(), null);
			feeds.FromFile();
			Assert.Equal(0, feeds.NewItemCount);
			Assert.True(SmartRssFile.FileToChannel(feeds[0].ChannelFileName, Config()).Items[0].IsRead);
			Close(f);
		}

		[Fact]
		public void EditChannel_ReplacesItAndKeepsCategory()
		{
			SmartRssConfig c = Config();
			ShowManager m = new ShowManager(c, Helper.GetResManager());
			Feeds2 feeds = AddLocalFeeds(c, m);
			int i = feeds.Items.FindByUrl(Feed("world.xml"));
			// The category is set before editing to check that the edit keeps it.
			feeds[i].Category = "Papers";
			string oldFile = feeds[i].ChannelFileName;
			int j = feeds.Items.FindByUrl(Feed("tech.rdf"));
			// tech.rdf is removed first, so editing world.xml's URL to tech.rdf leaves one
			// channel.
			feeds.RemoveChannelLink(feeds[j]);
			i = feeds.Items.FindByUrl(Feed("world.xml"));
			FrmAddFeed edit = new FrmAddFeed("edit", feeds, i, c, Helper.GetResManager());
			edit.Url = Feed("tech.rdf");
			Timer closer = new Timer();
			closer.Interval = 200;
			// The RetrieveFeeds dialog is closed only once its Done item is enabled, after
			// retrieval ends. The edit click blocks until then.
			closer.Tick += delegate
			{
				foreach (Form open in Application.OpenForms)
					if (open is RetrieveFeeds && Get<MenuItem>(open, "mnuDone").Enabled) { open.Close(); break; }
			};
			closer.Start();
			Call(edit, "menuItem1_Click", null, EventArgs.Empty);
			closer.Stop();
			// Stops the manager's download threads before the asserts.
			m.PauseAllJobs(true);
			Assert.Equal(1, feeds.Count);
			Assert.Equal(Feed("tech.rdf"), feeds[0].ChannelUrl);
			Assert.Equal("Papers", feeds[0].Category);
			// The replaced channel's file is deleted, not left in Data.
			Assert.False(File.Exists(Path.Combine(Dir, "Data", oldFile + ".chn")));
		}

		[Fact]
		public void RssAndRdfReading()
		{
			Rss20Channel rss = new Rss20Reader(Feed("world.xml")).Read();
			Assert.Equal("Example News", rss.Title);
			Assert.Equal(3, rss.Items.Count);
			Assert.Equal("audio/mpeg", rss.Items[1].Enclosure.Type);
			// The same length as ep1-120000.mp3, which the download tests use.
			Assert.Equal(120000, rss.Items[1].Enclosure.Length);
			Assert.Equal("Ben Holm", rss.Items[2].Author);
			Assert.Contains("calm start", rss.Items[2].Description);
			Assert.Equal(1, rss.PodcastShowCount);
			Rss20Channel rdf = new Rss20Reader(Feed("tech.rdf")).Read();
			Assert.Equal("Example Tech", rdf.Title);
			Assert.Equal(2, rdf.Items.Count);
			Assert.Equal("http://www.feeds.example/news/tech/1", rdf.Items[0].Guid);
			Assert.False(rdf.Items[0].NoPubDate);
		}

		[Fact]
		public void DateParsing()
		{
			DateTime utc = new DateTime(2024, 1, 2, 9, 0, 0, DateTimeKind.Utc);
			// Each format is read as the same instant. 10:00 +0100 is 09:00 UTC.
			Assert.Equal(utc, Helper.ParseDateTime("Tue, 02 Jan 2024 09:00:00 GMT").ToUniversalTime());
			Assert.Equal(utc, Helper.ParseDateTime("Tue, 02 Jan 2024 10:00:00 +0100").ToUniversalTime());
			Assert.Equal(utc, Helper.ParseDateTime("2024-01-02T09:00:00Z").ToUniversalTime());
			Assert.Equal(new DateTime(2005, 7, 24, 4, 0, 0, DateTimeKind.Utc), Helper.ParseDateTime("2005/07/24 04:00:00 GMT").ToUniversalTime());
			// A time with no date and single-digit parts still gives 7:05.
			Assert.Equal(new TimeSpan(7, 5, 0), Helper.ParseDateTime("7:5").TimeOfDay);
			// Text that cannot be parsed gives MinValue rather than an exception.
			Assert.Equal(DateTime.MinValue, Helper.ParseDateTime("soon"));
		}

		[Fact]
		public void ChannelFile_RoundTrip()
		{
			SmartRssConfig c = Config();
			Rss20Channel ch = new Rss20Reader(Feed("world.xml")).Read();
			ch.Items[0].IsRead = true;
			// Ampersand, quotes and a non-ASCII letter check the escaping and encoding of the
			// channel file.
			ch.Items[0].Title = "A & B \"c\" é";
			string name = SmartRssFile.ChannelToFile(ch, null, c);
			Rss20Channel back = SmartRssFile.FileToChannel(name, c);
			Assert.Equal(ch.Title, back.Title);
			Assert.Equal(ch.ChannelUrl, back.ChannelUrl);
			Assert.Equal("A & B \"c\" é", back.Items[0].Title);
			Assert.True(back.Items[0].IsRead);
			// Item 0 was marked read, so 2 of 3 are new.
			Assert.Equal(2, back.NewItemCount);
			Assert.Equal(ch.Items[1].PubDate, back.Items[1].PubDate);
			Assert.Equal(ch.Items[1].Enclosure.Url, back.Items[1].Enclosure.Url);
			// The description is stored in its own file under SubDataPath and read back by name.
			Assert.Contains("reopened", SmartRssFile.ReadFile(c.SubDataPath, back.Items[0].DesFileName));
		}

		[Fact]
		public void OpmlExport_ImportsBackAndCategoriesCount()
		{
			SmartRssConfig c = Config();
			Feeds2 feeds = AddLocalFeeds(c);
			feeds[0].Category = "A & B";
			CategoryCollection cats = feeds.Categories;
			// "A & B" and the uncategorized channel make two categories, with 3 + 2 = 5 items.
			Assert.Equal(2, cats.Count);
			Assert.Equal(5, cats[0].TotalItemCount + cats[1].TotalItemCount);
			feeds.ToOpmlFile();
			string opml = Path.Combine(Dir, "SmartRss.opml");
			ChannelLinkCollection back = new OpmlReader(opml).Read();
			Assert.Equal(2, back.Count);
			Assert.Equal(feeds[0].ChannelUrl, back[0].ChannelUrl);
			Assert.Equal("A & B", back[0].Category);
			TreeNode root = new OpmlBrowsingServices(opml, null, null).GetSubs();
			Assert.Equal(2, root.Nodes.Count);
			Assert.Equal("Un-Categorized", ((ChannelLink)root.Nodes[0].Tag).Category);
		}

		[Fact]
		public void PodcastShowFile_RoundTrip()
		{
			SmartRssConfig c = Config();
			PodcastShow show = new PodcastShow();
			show.Title = "Ep <1>";
			show.Url = "http://www.feeds.example/media/ep1-120000.mp3";
			show.Length = 120000;
			show.DownloadedLength = 500;
			show.State = PodcastShowState.Paused;
			// The saved show is written as the show file holds it, and its title checks XML
			// escaping. Resume is turned off before the manager is built, because the manager
			// reads the file when it is constructed.
			File.WriteAllText(Path.Combine(Dir, "PodcastShows.xml"), "<shows>" + Helper.PodcastShowToXmlString(show) + "</shows>");
			c.ResumeDownloadOnStartup = false;
			ShowManager m = new ShowManager(c, Helper.GetResManager());
			Assert.Equal(1, m.Shows.Count);
			Assert.Equal("Ep <1>", m.Shows[0].Title);
			Assert.Equal(show.Url, m.Shows[0].Url);
			Assert.Equal(PodcastShowState.Paused, m.Shows[0].State);
			m.PauseAllJobs(true);
		}

		[Fact]
		public void Web_FirstStartDefaults_GetNewsAll_CountsAndFailedChannel()
		{
			StartServer();
			SmartRssConfig c = Config();
			Feeds2 feeds = new Feeds2(c, null);
			// Two channels come from the server's OPML, and a missing URL is added so that one
			// channel fails.
			ChannelLinkCollection init = new OpmlReader("http://www.feeds.example/Feeds/SmartRssInit.xml?" + Helper.GetAgentCode()).Read();
			Assert.Equal(2, init.Count);
			ChannelLink broken = new ChannelLink();
			broken.ChannelUrl = "http://www.feeds.example/news/missing.xml";
			init.Add(broken);
			RetrieveFeeds rf = new RetrieveFeeds(c, Helper.GetResManager(), init, feeds, true);
			rf.ShowDialog();
			Assert.True(rf.HasError);
			Assert.Equal(2, feeds.Count);
			// One failure sets HasError but keeps the other two channels: 3 + 2 = 5 new items.
			Assert.Equal(5, feeds.NewItemCount);
			Assert.Equal("News", feeds[feeds.Items.FindByUrl("http://www.feeds.example/news/world.xml")].Category);

			mainFrm f = new mainFrm();
			f.Show();
			Application.DoEvents();
			// Fetching unchanged feeds again adds no new items, so the count stays 5.
			Call(f, "GetNewsForAllChannels", true);
			Feeds2 again = new Feeds2(Config(), null);
			again.FromFile();
			Assert.Equal(5, again.NewItemCount);
			Close(f);
		}

		/// <summary>The stand-in, without MilaRa's host (whose newer version would pop a message box over a test).</summary>
		class FeedsOnly : IWebProxy
		{
			public ICredentials Credentials { get; set; }
			/// <summary>
			/// Every request goes to loopback. The host checked here, and any request made before
			/// the server starts, go to port 9. Everything else goes to the server's port.
			/// </summary>
			public Uri GetProxy(Uri u) { return new Uri("http://127.0.0.1:" + (u.Host == "www.milara.example" || server == null ? 9 : port)); }
			public bool IsBypassed(Uri u) { return false; }
		}

		[Fact]
		public void Merge_CountsOnlyNewItems()
		{
			SmartRssConfig c = Config();
			Feeds2 feeds = new Feeds2(c, null);
			Rss20Channel first = new Rss20Reader(Feed("world.xml")).Read();
			// Drops the first item, so the first add counts 2. The same feed again adds 0. A
			// LastBuildDate one hour later lets the dropped item in, so 1 is added and the total
			// is 3.
			first.Items.RemoveRange(0, 1, c);
			Assert.Equal(2, feeds.AddChannel(first, null));
			Rss20Channel second = new Rss20Reader(Feed("world.xml")).Read();
			Assert.Equal(0, feeds.AddChannel(second, null));
			second = new Rss20Reader(Feed("world.xml")).Read();
			second.LastBuildDate = second.LastBuildDate.AddHours(1);
			Assert.Equal(1, feeds.AddChannel(second, null));
			Assert.Equal(3, feeds[0].TotalItemCount);
		}

		[Fact]
		public void Web_Bloglines_401WithoutLoginTreeWithIt()
		{
			StartServer();
			// A plain proxy to the server replaces FeedsOnly, so the picks.xml host below also
			// reaches the server.
			WebRequest.DefaultWebProxy = new WebProxy("127.0.0.1", port);
			// A wrong password gives a 401, thrown as WebException.
			WebException e = Assert.Throws<WebException>(delegate { new OpmlBrowsingServices("http://rpc.bloglines.com/listsubs", "smartrss", "wrong").GetSubs(); });
			Assert.Equal(HttpStatusCode.Unauthorized, ((HttpWebResponse)e.Response).StatusCode);
			TreeNode root = new OpmlBrowsingServices("http://rpc.bloglines.com/listsubs", "smartrss", "demo").GetSubs();
			Assert.Equal("Subscriptions", root.Text);
			Assert.Equal("http://www.feeds.example/news/tech.rdf", ((ChannelLink)root.Nodes[0].Tag).ChannelUrl);
			TreeNode picks = new OpmlBrowsingServices("http://www.milara.example/Feeds/picks.xml", null, null).GetSubs();
			Assert.Equal("News", ((ChannelLink)picks.Nodes[0].Nodes[0].Tag).Category);
		}

		[Fact]
		public void Web_PodcastDownload_ResumesPartialFile()
		{
			StartServer();
			SmartRssConfig c = Config();
			Directory.CreateDirectory(c.PodcastDataPath);
			// The first 50000 bytes follow i*7 mod 256. The check on byte 119999 expects the rest
			// to carry on the same pattern.
			byte[] head = new byte[50000];
			for (int i = 0; i < head.Length; i++) head[i] = (byte)(i * 7);
			File.WriteAllBytes(Path.Combine(c.PodcastDataPath, "ep1-120000.mp3"), head);
			ShowManager m = new ShowManager(c, Helper.GetResManager());
			Rss20Channel ch = new Rss20Reader("http://www.feeds.example/news/world.xml").Read();
			m.AddShowToDownloadListFromRssItem(ch.Items[1]);
			PodcastShow show = m.FindShowByRssItem(ch.Items[1]);
			// Polls for up to 10 s.
			for (int t = 0; t < 100 && show.State != PodcastShowState.Completed; t++) System.Threading.Thread.Sleep(100);
			m.PauseAllJobs(true);
			Assert.Equal(PodcastShowState.Completed, show.State);
			byte[] all = File.ReadAllBytes(Path.Combine(c.PodcastDataPath, "ep1-120000.mp3"));
			Assert.Equal(120000, all.Length);
			// unchecked is needed because converting the constant 839993 to byte would otherwise
			// be a compile-time overflow error.
			Assert.Equal(unchecked((byte)(119999 * 7)), all[119999]);
		}

		[Fact]
		public void Web_PodcastResume_ShortFeedLengthAndServerSendingWholeFile()
		{
			StartServer();
			SmartRssConfig c = Config();
			Directory.CreateDirectory(c.PodcastDataPath);
			ShowManager m = new ShowManager(c, Helper.GetResManager());
			System.Threading.Thread.Sleep(300); // lets its watch loop go idle
			// The feed says 30000 bytes of 120000; the other server ignores Range.
			foreach (string url in new string[] { "media/ep2-120000.mp3", "whole/ep3-120000.mp3" })
			{
				// 50000 zero bytes, more than the 30000 the first feed claims. Only bytes from the
				// server can make the last byte match.
				File.WriteAllBytes(Path.Combine(c.PodcastDataPath, Path.GetFileName(url)), new byte[50000]);
				PodcastShow show = new PodcastShow();
				show.Title = url;
				show.Url = "http://www.feeds.example/" + url;
				show.Length = url.StartsWith("media") ? 30000 : 120000;
				m.AddShowToDownloadList(show);
				for (int t = 0; t < 100 && show.State != PodcastShowState.Completed; t++) System.Threading.Thread.Sleep(100);
				System.Threading.Thread.Sleep(300); // the fetcher closes the file just after
				byte[] all = File.ReadAllBytes(Path.Combine(c.PodcastDataPath, show.FileName));
				Assert.Equal(120000, all.Length);
				Assert.Equal(unchecked((byte)(119999 * 7)), all[119999]);
			}
			m.PauseAllJobs(true);
		}

		[Fact]
		public void UndatedItemFetchedAgainUnchanged_IsNotNew()
		{
			Directory.CreateDirectory(Path.Combine(Dir, "Data"));
			string feed = Path.Combine(Dir, "Data", "undated.xml");
			File.WriteAllText(feed, "<rss version=\"2.0\"><channel><title>U</title><item><title>a</title><guid>g1</guid><description>same</description></item></channel></rss>");
			SmartRssConfig c = Config();
			Rss20Channel stored = SmartRssFile.FileToChannel(SmartRssFile.ChannelToFile(new Rss20Reader(feed).Read(), null, c), c);
			Rss20Item again = new Rss20Reader(feed).Read().Items[0];
			// An undated item with the same guid and description is not inserted again and not
			// marked new.
			Assert.Equal(0, stored.Items.Insert(again, c));
			Assert.False(again.NewlyAdded);
		}

		[Fact]
		public void DeleteChannel_WhileScheduledFetchReadsIt_StaysDeleted()
		{
			// A channel whose server answers only when the test lets it.
			System.Net.Sockets.TcpListener slow = new System.Net.Sockets.TcpListener(IPAddress.Loopback, 0);
			slow.Start();
			// No proxy, so the request goes straight to the loopback port.
			WebRequest.DefaultWebProxy = null;
			Rss20Channel news = new Rss20Reader(Feed("world.xml")).Read();
			news.ChannelUrl = "http://127.0.0.1:" + ((IPEndPoint)slow.LocalEndpoint).Port + "/world.xml";
			Feeds2 feeds = new Feeds2(Config(), null);
			feeds.AddChannel(news, null);
			feeds.AddChannel(new Rss20Reader(Feed("tech.rdf")).Read(), null);
			feeds.Items.Sort();
			feeds.ToFile();
			mainFrm f = new mainFrm();
			f.Show();
			Application.DoEvents();
			Call(f, "catView_KeyDown", Get<CategoryView>(f, "catView"), new KeyEventArgs(Keys.Return));
			// GetNewsTimerProc runs on another thread, as the fetch timer runs it.
			System.Threading.Thread timer = new System.Threading.Thread(delegate () { Call(f, "GetNewsTimerProc", (object)null); });
			timer.IsBackground = true;
			timer.Start();
			// Waits until the fetch has connected.
			for (int t = 0; t < 500 && !slow.Pending(); t++) { Application.DoEvents(); System.Threading.Thread.Sleep(20); }
			// The user answers the delete question; after that the server answers.
			bool answered = false;
			Timer user = new Timer();
			user.Interval = 100;
			// First closes the delete question. Only after that does it answer the pending
			// connection with HTTP/1.0 and world.xml.
			user.Tick += delegate
			{
				foreach (Form open in Application.OpenForms)
					if (open.GetType().Name == "MessageBoxForm") { open.Close(); answered = true; return; }
				if (answered && slow.Pending())
					using (System.Net.Sockets.TcpClient client = slow.AcceptTcpClient())
					{
						client.GetStream().Read(new byte[4096], 0, 4096);
						byte[] reply = System.Text.Encoding.UTF8.GetBytes("HTTP/1.0 200 OK\r\nContent-Type: text/xml\r\n\r\n" + File.ReadAllText(Feed("world.xml")));
						client.GetStream().Write(reply, 0, reply.Length);
					}
			};
			user.Start();
			// Blocks while the question is open. The asserts show that the channel deleted is the
			// one on the slow server.
			Call(f, "deleteChannel");
			for (int t = 0; t < 500 && timer.IsAlive; t++) { Application.DoEvents(); System.Threading.Thread.Sleep(20); }
			user.Stop();
			slow.Stop();
			// The fetch finishing after the delete must not bring the channel back.
			Assert.Equal(1, Get<Feeds2>(f, "feeds2").Count);
			Assert.Equal(Feed("tech.rdf"), Get<Feeds2>(f, "feeds2")[0].ChannelUrl);
			Close(f);
		}

		[Fact]
		public void OtherSettings_DoneIsNotTakenAsCancel()
		{
			FrmSettings s = new FrmSettings(Config(), Helper.GetResManager());
			// Done is clicked once the form is shown, and ShowDialog must then report OK.
			s.Shown += delegate { Get<MenuItem>(s, "mnuDone").PerformClick(); };
			Assert.Equal(DialogResult.OK, s.ShowDialog());
		}

		/// <summary>Answers each message box the program shows, as the user does with OK.</summary>
		static Timer MessageCloser()
		{
			// Closes one box per tick, matched by type name.
			Timer closer = new Timer();
			closer.Interval = 100;
			closer.Tick += delegate
			{
				foreach (Form open in Application.OpenForms)
					if (open.GetType().Name == "MessageBoxForm") { open.Close(); break; }
			};
			closer.Start();
			return closer;
		}

		[Fact]
		public void ScheduleSettings_DoneKeepsABadValueOpenAndSavesAGoodOne()
		{
			SmartRssConfig c = Config();
			ScheduleSettings s = new ScheduleSettings(c, Helper.GetResManager());
			s.Show();
			Get<CheckBox>(s, "chkUseSchedule").Checked = true;
			// 75 is refused: the box is closed and DialogResult stays None, so the form remains
			// open.
			Get<TextBox>(s, "txtMinutes").Text = "75";
			Timer closer = MessageCloser();
			Get<MenuItem>(s, "mnuDone").PerformClick();
			closer.Stop();
			Assert.Equal(DialogResult.None, s.DialogResult);
			Get<TextBox>(s, "txtMinutes").Text = "30";
			// The desktop's editable combo drops its selection on Enter.
			Get<ComboBox>(s, "comboEveryHour").SelectedIndex = -1;
			Get<MenuItem>(s, "mnuDone").PerformClick();
			Assert.Equal(DialogResult.OK, s.DialogResult);
			Assert.True(c.UseSchedule);
			Assert.Equal(30, c.ScheduleMinute);
			Assert.Equal(1, c.ScheduleHour);
			s.Dispose();
		}

		[Fact]
		public void ScheduledFetch_PreFetchTurnedOnFromMenu_TakesTheNews()
		{
			Directory.CreateDirectory(Path.Combine(Dir, "Data"));
			string feed = Path.Combine(Dir, "Data", "pics.xml");
			// Each item's description holds an image tag. The second version puts b in front of a.
			string item = "<item><title>{0}</title><description>&lt;img src=\"http://www.feeds.example/{0}.png\"&gt;</description></item>";
			File.WriteAllText(feed, "<rss version=\"2.0\"><channel><title>Pics</title>" + string.Format(item, "a") + "</channel></rss>");
			Feeds2 feeds = new Feeds2(Config(), null);
			feeds.AddChannel(new Rss20Reader(feed).Read(), null);
			feeds.ToFile();
			File.WriteAllText(feed, "<rss version=\"2.0\"><channel><title>Pics</title>" + string.Format(item, "b") + string.Format(item, "a") + "</channel></rss>");

			mainFrm f = new mainFrm();
			f.Show();
			Application.DoEvents();
			Timer closer = MessageCloser();
			// Turning pre-fetch on shows a message box, which the timer closes.
			Get<MenuItem>(f, "mnuPreFetchImages").PerformClick();
			closer.Stop();
			// The timer's thread runs the scheduled fetch.
			Exception error = null;
			System.Threading.Thread timer = new System.Threading.Thread(delegate ()
			{
				try { Call(f, "GetNewsTimerProc", (object)null); } catch (Exception e) { error = e; }
			});
			timer.IsBackground = true;
			timer.Start();
			for (int t = 0; t < 500 && timer.IsAlive; t++) { Application.DoEvents(); System.Threading.Thread.Sleep(20); }
			Assert.Null(error);
			Assert.False(timer.IsAlive);
			// The fetch with pre-fetch on must finish without error and add b, giving 2.
			Assert.Equal(2, Get<Feeds2>(f, "feeds2")[0].TotalItemCount);
			Close(f);
		}

		[Fact]
		public void AddWizard_TakesKeysAgainAfterADialogItOpened()
		{
			FormAddWizard w = new FormAddWizard(new Feeds2(Config(), null), Config(), Helper.GetResManager());
			w.Show();
			MenuView list = Get<MenuView>(w, "_menuView");
			// Item 4 opens FrmAddFeed. The timer leaves it through its menu, and the list must
			// have focus again afterwards.
			list.SelectedIndex = 4;
			Timer closer = new Timer();
			closer.Interval = 50;
			closer.Tick += delegate
			{
				foreach (Form open in Application.OpenForms)
					if (open is FrmAddFeed) { Get<MenuItem>(open, "mnuMenu").PerformClick(); break; }
			};
			closer.Start();
			Call(w, "_menuView_KeyDown", list, new KeyEventArgs(Keys.Return));
			closer.Stop();
			Assert.True(list.Focused);
			w.Dispose();
		}

		[Fact]
		public void PodcastStoppedByUser_CanBeStartedAgain()
		{
			ShowManager m = new ShowManager(Config(), Helper.GetResManager());
			PodcastShow show = new PodcastShow();
			show.State = PodcastShowState.Waiting;
			// A waiting show stopped by the user becomes Stopped, and CanDownloadJobBeStarted
			// still allows it.
			m.StopShow(show);
			Assert.Equal(PodcastShowState.Stopped, show.State);
			Assert.True(m.CanDownloadJobBeStarted(show));
			m.PauseAllJobs(true);
		}

		[Fact]
		public void Web_VersionCheck_SeesNewerVersion()
		{
			StartServer();
			WebRequest.DefaultWebProxy = new WebProxy("127.0.0.1", port);
			// The checker reads the server's answer as version 2.0.0.0.
			Assert.Equal(new Version(2, 0, 0, 0), new VersionChecker(Config(), Helper.GetResManager()).Check());
		}
	}
}
