// One short test per job, run through the program as Main joins it, against the game server stand-in.
using System;
using System.IO;
using System.Windows.Forms;
using Sanktrum;
using Sanktrum.Shared;
using Sanktrum.TCP;
using Sanktrum.TransmitTypes;
using Xunit;
using static Sanktrum.Tests.Program;

namespace Sanktrum.Tests
{
	/// <summary>
	/// Tests in one xUnit collection never run at the same time, so these tests take turns with the
	/// single running program and its static state in ShGui and SH.
	/// </summary>
	[Collection("program")]
	public class JobTests
	{
		static drawFrm Map { get { return ShGui.pDrawFrm; } }

		/// <summary>
		/// Tests search this XML for the log messages the client writes.
		/// </summary>
		static string LogXml { get { return Ui(() => SH.LogNode.OuterXml); } }

		static Unit Select(Func<Unit, bool> which)
		{
			// Takes the first own unit the predicate accepts and makes its cell the selection, so
			// the map's unit commands act on it; tests that need a kind of unit that may be
			// missing call FreshPlayer before this.
			Unit u = Ui(() => OwnUnits().Find(v => which(v)));
			Ui(delegate { SH.SEL_X = u.x; SH.SEL_Y = u.y; });
			return u;
		}

		static Castle OwnCastle()
		{
			return Ui(delegate
			{
				// Scans the whole party map column by column and returns the first castle whose
				// id_tbl_players equals SH.UID; null when the player has none.
				for (ushort x = 0; x < SH.Party.size_x; x++)
					for (ushort y = 0; y < SH.Party.size_y; y++)
						if (SH.Castles[x, y] != null && SH.Castles[x, y].id_tbl_players == SH.UID)
							return SH.Castles[x, y];
				return null;
			});
		}

		// ---- login screen and forms

		[Fact]
		public void EveryFormOpensWithItsResources()
		{
			// Joins a party first, so the main forms exist and hold loaded data.
			InGame();
			Ui(delegate
			{
				// Main made the four screens; the other three forms open from them.
				Assert.True(ShGui.pLoginFrm != null && ShGui.pDrawFrm != null && ShGui.pBuildFrm != null && ShGui.pMinimapFrm != null);
				// Each form only has to be built without throwing; it is disposed straight away.
				foreach (Form f in new Form[] { new msgForm(0), new _regFrm(true), new _settFrm() })
					f.Dispose();
			});
		}

		[Fact]
		public void RegisterFormRefusesPasswordsThatDiffer()
		{
			Offline();
			// Clears earlier message boxes so BoxText holds only what this test causes.
			ClearBoxes();
			_regFrm f = Ui(() => new _regFrm(true));
			Ui(delegate { f.textP1.Text = "one"; f.textP2.Text = "two"; });
			Click(f, "regBtn_Click");
			Assert.Contains("Password not match!", BoxText);
			// Different passwords are refused before any connection is tried, so the network stays
			// stopped.
			Assert.Equal(SH.Flags.NetworkStopped, SH.Flag);
			Ui(f.Dispose);
		}

		[Fact]
		public void SettingsAreSavedOnAuthorisationAndRestored()
		{
			Connect(Srv.Host, "1001", "alpha");
			// Authorisation has succeeded once the Connect button stays down, and the settings
			// file is written by then.
			WaitUi(() => ShGui.pLoginFrm.btnConnect.Down);
			Assert.Contains("textUIN=\"1001\"", File.ReadAllText(Path.Combine(SH.Path, "settings.xml")));
			// After the IP box is overwritten, restoring brings the host back from settings.xml.
			Ui(delegate { ShGui.pLoginFrm.textIP.Text = "elsewhere"; SH.RestoreSettings(); });
			Assert.Equal(Srv.Host, Ui(() => ShGui.pLoginFrm.textIP.Text));
		}

		[Fact]
		public void ConnectWithNoServerShowsTheConnectionError()
		{
			// No server answers at the host from Server.FreeHost(), as the error awaited below
			// shows.
			Connect(Server.FreeHost(), "1001", "alpha");
			WaitFor(() => BoxText.Contains("Can't connect to"));
			WaitUi(() => SH.Flag == SH.Flags.NetworkStopped && ShGui.pLoginFrm.btnConnect.Enabled);
		}

		[Fact]
		public void CloseEndsTheProgram()
		{
			Offline();
			Click(ShGui.pLoginFrm, "closeBtn_Click");
			WaitFor(() => !Running);
		}

		[Fact]
		public void CloseWhileConnectedEndsTheProgram()
		{
			Connect(Srv.Host, "1001", "alpha");
			// Waiting for the two parties makes sure the connection is up before closing.
			WaitUi(() => SH.Parties.Count == 2);
			// The thread held in the login form's th field; close must end it along with the
			// program.
			System.Threading.Thread th = (System.Threading.Thread)Field(ShGui.pLoginFrm, "th");
			Click(ShGui.pLoginFrm, "closeBtn_Click");
			WaitFor(() => !Running && !th.IsAlive);
		}

		// ---- network jobs

		[Fact]
		public void RegisterShowsTheNewUin()
		{
			Offline();
			ClearBoxes();
			// The registration request goes to the host in the login form's IP box.
			Ui(delegate { ShGui.pLoginFrm.textIP.Text = Srv.Host; });
			_regFrm f = Ui(() => new _regFrm(true));
			Ui(delegate { f.textP1.Text = "delta"; f.textP2.Text = "delta"; });
			Click(f, "regBtn_Click");
			WaitFor(() => BoxText.Contains("Your new Solnevo UIN"));
			// Matches any new UIN beginning with 100.
			Assert.Contains("registered UIN 100", Srv.Log);
		}

		[Fact]
		public void FailedAuthorisationIsReported()
		{
			Connect(Srv.Host, "1001", "wrong");
			WaitFor(() => BoxText.Contains("Authorization failed."));
			WaitUi(() => SH.Flag == SH.Flags.NetworkStopped);
		}

		[Fact]
		public void ConnectListsThePartiesAndBrowsesThem()
		{
			Connect(Srv.Host, "1001", "alpha");
			// The first of the two parties is shown, with its picture, when the list arrives.
			WaitUi(() => SH.Parties.Count == 2 && ShGui.pLoginFrm.lblGameName.Text == "Stand-in party");
			Assert.NotNull(Ui(() => ShGui.pLoginFrm.bmpDN.Image));
			Click(ShGui.pLoginFrm, "btnR_Click");
			Assert.Equal("Closed party", Ui(() => ShGui.pLoginFrm.lblGameName.Text));
			Assert.Equal("2/2", Ui(() => ShGui.pLoginFrm.lblGames.Text));
			// A refused join on the last party leaves no arrow past the end of the list.
			Click(ShGui.pLoginFrm, "btnJoin_Click");
			WaitFor(() => BoxText.Contains("Only one account per map allowed."));
			// The join button comes back after the refusal, while the right arrow stays off at the
			// last party.
			WaitUi(() => ShGui.pLoginFrm.btnJoin.Enabled);
			Assert.False(Ui(() => ShGui.pLoginFrm.btnR.Enabled));
			Click(ShGui.pLoginFrm, "btnL_Click");
			Assert.Equal("Stand-in party", Ui(() => ShGui.pLoginFrm.lblGameName.Text));
		}

		[Fact]
		public void JoinShowsTheMapWithOwnUnitsAndCastle()
		{
			InGame();
			Assert.True(Ui(() => OwnUnits().Count) >= 1);
			Assert.NotNull(OwnCastle());
			Assert.Contains("offline messages ended", LogXml);
		}

		[Fact]
		public void TapsPlanAndMoveAUnitAndLiftTheFog()
		{
			InGame();
			Unit u = Select(v => true);
			// The target is the cell below the unit; the fog is read two cells further down, at y
			// + 3 from the unit.
			ushort x = u.x, y = (ushort)(u.y + 1);
			int before = Ui(() => (int)SH.Fog[x, y + 2]);
			Tap(u.x, u.y);
			// A second tap on the unit is made only when the first did not leave the path status
			// Ready.
			if (Ui(() => SH.Units.PathStatus) != CUnits.EPathStatus.Ready)
				Tap(u.x, u.y);
			Tap(x, y);
			Tap(x, y);
			// The unit must stand on the target with the fog value below it raised, and the server
			// must record the applied move.
			WaitUi(() => SH.Units[x, y] == u && SH.Fog[x, y + 2] > before);
			Assert.Contains("move of unit " + u.id + " to (" + x + ", " + y + ") applied", Srv.Log);
		}

		[Fact]
		public void ArrowKeysScrollTheMap()
		{
			InGame();
			Ui(delegate { SH.LT.X = 5; });
			// One Right key moves SH.LT.X from 5 to 8, three per press; the private handler is
			// called with a null sender.
			Ui(delegate { typeof(drawFrm).GetMethod("drawFrm_KeyDown", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance).Invoke(Map, new object[] { null, new KeyEventArgs(Keys.Right) }); });
			Assert.Equal(8, Ui(() => SH.LT.X));
		}

		[Fact]
		public void NextUnitSelectsTheOtherOwnUnit()
		{
			InGame();
			// The test needs two own units; FreshPlayer is called when there are fewer.
			if (Ui(() => OwnUnits().Count) < 2)
				FreshPlayer();
			Click(Map, "btnSRight_Click");
			string first = Ui(() => SH.SEL_X + "," + SH.SEL_Y);
			Click(Map, "btnSRight_Click");
			// Two presses of next-unit must select two different cells, both holding a unit.
			Assert.NotEqual(first, Ui(() => SH.SEL_X + "," + SH.SEL_Y));
			Assert.NotNull(Ui(() => SH.Units[SH.SEL_X, SH.SEL_Y]));
		}

		[Fact]
		public void SentryIsSetOnTheServer()
		{
			InGame();
			// A unit without sentry, so the server log must show the flag turned to 1.
			Unit u = Select(v => !v.sentry);
			Click(Map, "btnSentry_Click");
			Click(Map, "btnSentry_Click");
			WaitFor(() => Srv.Log.Contains("sentry of unit " + u.id + " now 1"));
			WaitUi(() => SH.Units[u.x, u.y]?.sentry == true);
		}

		[Fact]
		public void PanelHidesAndShows()
		{
			InGame();
			Click(Map, "bitmapButton6_Click");
			Assert.False(Ui(() => Map.panelBottom.Visible));
			Click(Map, "btnPanelUp_Click");
			Assert.True(Ui(() => Map.panelBottom.Visible));
		}

		[Fact]
		public void LogPanelPagesAndCentresOnAnEntry()
		{
			InGame();
			Ui(delegate
			{
				for (ushort i = 0; i < 12; i++)
					SH.Output(MessageType.MSG_NOTICE, "entry " + i, DateTime.Now, (ushort)(10 + i), (ushort)(12 + i), 0, true, true);
				Map.btnMsg.Down = true;
			});
			Click(Map, "btnMsg_Click");
			Assert.True(Ui(() => Map.panelLog.Visible));
			Click(Map, "bitmapButton1_Click");
			// Next page and previous page move PageIndex from 0 to 1 and back.
			Assert.Equal(1, ShGui.PageIndex);
			Click(Map, "bitmapButton2_Click");
			Assert.Equal(0, ShGui.PageIndex);
			Click(Map, "btnlog1_Click", Map.log_btns[0]);
			// The first button of page 0 holds the last entry written, i = 11, at (21, 23);
			// choosing it selects that cell and closes the panel.
			Assert.Equal("21,23", Ui(() => SH.SEL_X + "," + SH.SEL_Y));
			Assert.False(Ui(() => Map.panelLog.Visible));
		}

		[Fact]
		public void MinimapOpensAndGoesTo()
		{
			InGame();
			Ui(delegate { ShGui.pMinimapFrm.MapReady = false; ShGui.pMinimapFrm.scrH.Value = 5; SH.LT.X = 0; });
			Click(Map, "btnMiniMap_Click");
			WaitUi(() => ShGui.pMinimapFrm.Visible);
			Assert.Equal(0, Ui(() => ShGui.pMinimapFrm.scrH.Value));      // centred on the left edge: clamped, not thrown
			Ui(delegate { ((TextBox)Field(ShGui.pMinimapFrm, "textX")).Text = "12"; ((TextBox)Field(ShGui.pMinimapFrm, "textY")).Text = "20"; });
			Click(ShGui.pMinimapFrm, "btnGoto_Click");
			// Goto 12,20 selects that cell and puts SH.LT at 8,15, four columns left of it and
			// five rows above it.
			Assert.Equal("12,20 8,15", Ui(() => SH.SEL_X + "," + SH.SEL_Y + " " + SH.LT.X + "," + SH.LT.Y));
			Click(ShGui.pMinimapFrm, "closeBtn_Click");
		}

		[Fact]
		public void BuildingsMenuBuildsAUnitAndUpgradesAndRenamesTheCastle()
		{
			InGame();
			Castle c = OwnCastle();
			Ui(delegate { SH.SEL_X = c.x; SH.SEL_Y = c.y; });
			Click(Map, "mu_buildings_Click");
			WaitUi(() => ShGui.pBuildFrm.Visible && ShGui.BuildInfo[0].Enabled);
			buildFrm b = ShGui.pBuildFrm;
			MouseEventArgs up = new MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0);
			Ui(delegate
			{
				// These buttons act on release: each is set down and its private mouse-up handler
				// is called with a left-button event, first for BuildInfo[0], then for the first
				// of b.Buttons.
				ShGui.BuildInfo[0].Down = true;
				typeof(buildFrm).GetMethod("BtnKeyUp", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance).Invoke(b, new object[] { ShGui.BuildInfo[0], up });
				b.Buttons[0].Down = true;
				typeof(buildFrm).GetMethod("on_unit_up", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance).Invoke(b, new object[] { b.Buttons[0], up });
			});
			Click(b, "btnBuild_Click");
			WaitFor(() => Srv.Log.Contains("build recorded in"));
			// The level is read from the castle object captured before the upgrade; the wait reads
			// the current entry of SH.Castles, with ?. so a null array or cell keeps it polling
			// instead of throwing.
			byte level = c.level;
			Click(b, "btnUpgrade_Click");
			WaitUi(() => SH.Castles?[c.x, c.y]?.level == level + 1);
			Ui(delegate { b.textCastleName.Text = "Testburg"; });
			Click(b, "btnRename_Click");
			WaitUi(() => SH.Castles?[c.x, c.y]?.name == "Testburg");
		}

		[Fact]
		public void MessengerReachesOnePlayerAndAll()
		{
			InGame();
			using (Peer p = new Peer(Srv.Host))
			{
				// Asks for the peer's player info; the request is only queued here.
				Ui(() => SH.Players.CheckPlayerInfo(p.UID, 1));
				Click(ShGui.pLoginFrm, "timer_Tick");          // the 20 s ping: queued requests go out with it
				WaitUi(() => SH.Players[p.UID] != null);
				msgForm f = Ui(() => new msgForm(p.UID));
				// A form made for one UID starts with that player chosen in the list.
				Assert.Equal("Player1002", Ui(() => (string)f.combo.SelectedItem));
				Ui(delegate { ((TextBox)Field(f, "textB2")).Text = "hello one"; });
				Click(f, "btnSend_Click");
				// The peer sees each message as the sender's UID, a colon, then the text.
				WaitFor(() => p.All.Contains(SH.UID + ":hello one"));
				// Index 0 of the list sends to everyone.
				Ui(delegate { f.combo.SelectedIndex = 0; ((TextBox)Field(f, "textB2")).Text = "hello all"; });
				Click(f, "btnSend_Click");
				WaitFor(() => p.All.Contains(SH.UID + ":hello all"));
				Ui(f.Dispose);
			}
		}

		[Fact]
		public void SetPasswordStoresAUserPassword()
		{
			InGame();
			// The form built with false sets a user password for the account; logging in with it
			// afterwards brings the user-password warning.
			_regFrm f = Ui(() => new _regFrm(false));
			Ui(delegate { f.textP1.Text = "ally1"; f.textP2.Text = "ally1"; });
			Click(f, "regBtn_Click");
			WaitFor(() => Srv.Log.Contains("user password of 1001 set"));
			Connect(Srv.Host, "1001", "ally1");
			WaitFor(() => BoxText.Contains("You're running SOLNEVO under user password!!!"));
		}

		[Fact]
		public void PersonalDataAndNicknameAreSent()
		{
			InGame();
			_settFrm f = Ui(() => new _settFrm());
			// The city holds non-ASCII letters, so the data has to pass through the client's text
			// encoding.
			Ui(delegate { f.textFN.Text = "Ann"; f.textCity.Text = "M\u00fcnchenstein \u00fcber Gr\u00fcnw\u00e4ldchen"; });
			Click(f, "btnData_Click");
			WaitFor(() => Srv.Log.Contains("personal data of 1001 stored: ['Ann'"));
			// A new random name on each run, so the change is always a real one.
			string name = "Player" + Guid.NewGuid().ToString("N").Substring(0, 6);
			Ui(delegate { f.textName.Text = name; });
			Click(f, "regBtn_Click");
			WaitUi(() => SH.PlayerName == name);
		}

		[Fact]
		public void TestCombatModeToggles()
		{
			InGame();
			bool on = Ui(() => Map.mu_test_combat.Checked);
			// The mode flips from whatever state it starts in, and the server logs the toggle.
			Click(Map, "menuItem13_Click");
			Assert.NotEqual(on, Ui(() => Map.mu_test_combat.Checked));
			WaitFor(() => Srv.Log.Contains("test combat mode toggled by 1001"));
		}

		[Fact]
		public void VoteIsEchoedByTheServer()
		{
			InGame();
			bool voted = Ui(() => Map.mu_vote.Checked);
			Click(Map, "mu_vote_Click");
			WaitUi(() => Map.mu_vote.Checked != voted);
			// The server logs the new vote: 1 when it was off before, 0 when it was on.
			Assert.Contains("vote of 1001 = " + (voted ? 0 : 1), Srv.Log);
			Click(Map, "menuItem1_Click");
			WaitUi(() => SH.Party == null && ShGui.pLoginFrm.Visible);
			// Leaving the party keeps the vote for it in the settings.
			Assert.Contains("vote7=\"" + (voted ? "no" : "yes") + "\"", File.ReadAllText(Path.Combine(SH.Path, "settings.xml")));
		}

		[Fact]
		public void SurrenderLeavesTheParty()
		{
			InGame();
			Click(Map, "menuItem12_Click");
			WaitFor(() => Srv.Log.Contains("player 1001 surrendered"));
			// Surrender leaves the party, stops the network and shows the login form.
			WaitUi(() => SH.Party == null && SH.Flag == SH.Flags.NetworkStopped && ShGui.pLoginFrm.Visible);
		}

		[Fact]
		public void GetInfoItemsAnswer()
		{
			InGame();
			Select(v => true);
			// Clears message boxes so the profit box awaited below comes from these items.
			ClearBoxes();
			foreach (string item in new string[] { "menuItem14_Click", "menuItem13_Click_1", "menuItem3_Click", "menuItem6_Click", "menuItem4_Click", "menuItem5_Click" })
				Click(Map, item);
			// Answers arrive from the server at different times; the wait covers three of them,
			// and the remaining texts are asserted right after.
			WaitFor(() => LogXml.Contains("Nearest turn") && LogXml.Contains("ready to move again in 0h:30m") && BoxText.Contains("Your profit"));
			string log = LogXml;
			Assert.Contains("Your gold: 100", log);
			Assert.Contains("Tick will be in 30 minutes.", log);
			Assert.Contains("14 days for vacation", log);
		}

		[Fact]
		public void PowerUpAndDisbandAUnit()
		{
			InGame();
			// Needs an own unit with no artefacts; FreshPlayer is called when no unit qualifies.
			if (Ui(() => OwnUnits().Find(v => v.Artefacts == null)) == null)
				FreshPlayer();
			Unit u = Select(v => v.Artefacts == null);
			byte level = u.level;
			Click(Map, "mu_ut_powerup_Click");
			// Power-up must raise the level by one; disband then empties the cell.
			WaitUi(() => SH.Units[u.x, u.y]?.level == level + 1);
			Click(Map, "mu_ut_disband_Click");
			WaitUi(() => SH.Units[u.x, u.y] == null);
		}

		[Fact]
		public void ArtefactOfAUnitIsShownAndBurnt()
		{
			InGame();
			if (Ui(() => OwnUnits().Find(v => v.Artefacts != null)) == null)
				FreshPlayer();
			Unit u = Select(v => v.Artefacts != null);
			// Chosen and burnt in one go on the UI thread, so no sync from the network changes the cell in between.
			Ui(delegate
			{
				// Gathers the selected unit's artefacts into the buttons and presses the first
				// one, which must show a picture and enable burning.
				ArtsHolder.Collect(SH.Units[u.x, u.y]); ArtsHolder.SetButtons(); Map.barts[0].Down = true; ArtsHolder.ClickButton(Map.barts[0]);
				Assert.NotNull(Map.barts[0].ArtefactInfo.bitmap);
				Assert.True(Map.btnArtBurn.Enabled);
				Click(Map, "btnArtBurn_Click");
			});
			WaitFor(() => Srv.Log.Contains("burnt"));
			// The unit stays on its cell but carries no artefacts.
			WaitUi(() => SH.Units[u.x, u.y] != null && SH.Units[u.x, u.y].Artefacts == null);
		}

		[Fact]
		public void ExitSavesLogAndMapThatTheNextJoinReads()
		{
			InGame();
			string mark = "mark " + Guid.NewGuid();
			// A unique line written to the log before leaving; finding it after the next join
			// shows that the log saved on exit is read back.
			Ui(() => { SH.Output(MessageType.MSG_NOTICE, mark, DateTime.Now, 0, 0, 0, true, true); return 0; });
			Click(Map, "menuItem1_Click");
			WaitUi(() => SH.Party == null && ShGui.pLoginFrm.Visible);
			// The party's map is saved under games, in a folder named after the party; its first
			// four bytes are checked against fixed values.
			byte[] map = File.ReadAllBytes(Path.Combine(SH.Path, "games", "Stand-in party", "solnevo.map"));
			Assert.Equal(new byte[] { 40, 0, 40, 0 }, new byte[] { map[0], map[1], map[2], map[3] });
			InGame();
			Assert.Contains(mark, LogXml);
		}

		[Fact]
		public void SilentServerTimesOut()
		{
			using (Server s = new Server())
			{
				Connect(s.Host, "1001", "alpha");
				WaitUi(() => ShGui.pLoginFrm.btnConnect.Down);
				// Cut to one second so the timeout comes quickly once the server goes quiet.
				Ui(delegate { ShGui.pLoginFrm.badTimer.Interval = 1000; });
				s.Signal("STOP");
				WaitFor(() => BoxText.Contains("Connection timeout..."));
				s.Signal("CONT");
			}
			// Restores the long timeout so later tests are not cut off.
			Ui(delegate { ShGui.pLoginFrm.badTimer.Interval = 80000; });
			Offline();
		}

		static void FakeJoin(FakeServer f)
		{
			Connect(f.Host, "1001", "alpha");
			// The fake server walks the handshake step by step: accept, read the version command,
			// answer authorised, then describe one 20 by 20 party.
			f.Accept();
			f.Expect(TCP_CMD.CMD_VERSION);
			f.Send(new CTCPCmd(TCP_CMD.SVR_AUTHORIZE_SUCCESSFULL));
			PartyDescription pd = new PartyDescription();
			pd.id = 3; pd.sz_game_name = "Fake party"; pd.size_x = 20; pd.size_y = 20; pd.castles_left = 1; pd.player_exists = 1;
			CTCPCmd games = new CTCPCmd(TCP_CMD.SVR_GAME_DESC);
			games.SetP(1, 1);
			games.SetPB(2, 1, 1);
			games.Attach(pd.ToData());
			f.Send(games);
			WaitUi(() => ShGui.pLoginFrm.btnJoin.Enabled);
			Click(ShGui.pLoginFrm, "btnJoin_Click");
			// Join must send a login command; the reply carries 77, the same value later used as
			// id_tbl_player of the unit synced as own, and the name "Tester" ended by a zero byte.
			f.Expect(TCP_CMD.CMD_LOGIN);
			CTCPCmd yes = new CTCPCmd(TCP_CMD.SVR_LOGIN_YES_NEW);
			yes.SetP(1, 77);
			yes.SetPW(3, 1, 5);
			yes.SetPW(3, 2, 5);
			yes.Attach(System.Text.Encoding.Default.GetBytes("Tester\0"));
			f.Send(yes);
			// Returns only once the client reports it is ready.
			WaitUi(() => SH.RState == SH.RunState.Ready);
		}

		[Fact]
		public void MoveReplyForAnUnknownUnitDisconnects()
		{
			using (FakeServer f = new FakeServer())
			{
				FakeJoin(f);
				f.Send(new CTCPCmd(TCP_CMD.SVR_PONG));     // the client sends what it queued when a packet arrives
				// The client's army sync must arrive before the move is sent.
				f.Expect(TCP_CMD.CMD_ARMY_SYNC);
				CTCPCmd move = new CTCPCmd(TCP_CMD.SVR_MOVE_UNIT);
				move.SetPW(2, 1, 6); move.SetPW(2, 2, 6); move.SetPW(3, 1, 3); move.SetPW(3, 2, 3); move.SetPB(4, 2, 1);
				// No unit was ever sent to the client, so this move refers to none it knows; the
				// client shows an error and leaves the party.
				f.Send(move);
				WaitFor(() => BoxText.Contains("Error: TCP_CMD.SVR_MOVE_UNIT"));
				WaitUi(() => SH.Party == null && SH.Flag == SH.Flags.NetworkStopped);
			}
		}

		[Fact]
		public void OwnAttackNamesTheDefendersOwner()
		{
			using (FakeServer f = new FakeServer())
			{
				FakeJoin(f);
				foreach (TCP_CMD c in new TCP_CMD[] { TCP_CMD.SVR_UNIT_SYNC_OWN, TCP_CMD.SVR_UNIT_SYNC_ENEMY })
				{
					Unit u = new Unit();
					// Unit ids come from the command values, so the two units differ; the own unit
					// stands at 5,5 and the other at 6,5, each with 10 hit points.
					u.id = (uint)c; u.x = (ushort)(c == TCP_CMD.SVR_UNIT_SYNC_OWN ? 5 : 6); u.y = 5; u.hp_full = u.hp_real = 10;
					u.id_tbl_player = c == TCP_CMD.SVR_UNIT_SYNC_OWN ? 77u : 0u;     // 0 is a rebel
					CTCPCmd sync = new CTCPCmd(c);
					sync.Attach(u.ToData());
					f.Send(sync);
				}
				// Waits for the enemy unit, which is sent last.
				WaitUi(() => SH.Units[6, 5] != null);
				// Our unit at 5,5 attacks the rebel at 6,5; no data means we attacked.
				CTCPCmd fight = new CTCPCmd(TCP_CMD.SVR_COMBAT_RESULT);
				fight.SetPW(2, 1, 6); fight.SetPW(2, 2, 5); fight.SetPW(3, 1, 5); fight.SetPW(3, 2, 5); fight.SetPB(1, 1, 5); fight.SetPB(1, 2, 5);
				// The log size before sending lets the wait spot the combat line.
				int lines = Ui(() => SH.LogNode.ChildNodes.Count);
				f.Send(fight);
				WaitUi(() => SH.LogNode.ChildNodes.Count > lines);
				// The text, double space included, is read from the last log entry.
				Assert.Contains("Your Peasant  attacks Rebel's ", Ui(() => SH.LogNode.LastChild.Attributes["msg"].Value));
			}
			// Resets the client once the fake server is gone.
			Offline();
		}
	}
}
