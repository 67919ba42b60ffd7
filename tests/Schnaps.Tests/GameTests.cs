/*
 * Checks the card game rules through Game, Player, Config and Spil, wired the way the forms wire
 * them. GameFixture reads the settings file first. NewGame then sets the global mode, attaches
 * handlers and starts an already dealt game, while IncomingMessage texts collect in Messages for
 * the asserts. Position overwrites both hands, the trump suit and the turn, so each rule starts
 * from a known position. The settings tests rewrite the real settings file and restore and re-read
 * it in finally.
 */
using System.Collections.Generic;
using System.IO;
using System.Linq;
using SchnapsLibrary;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace Schnaps.Tests
{
	// A game joined to its events as Form1 joins it to the board.
	public abstract class GameFixture
	{
		/// <summary>
		/// xUnit makes a new instance per test, so this starts empty each time.
		/// Config_BadLineIsReportedNotThrown relies on that to expect exactly one text.
		/// </summary>
		internal readonly List<string> Messages = new List<string>();

		protected GameFixture()
		{
			Config.ReadFromFile();
		}

		// As MainMenu.btnNew_Click and Form1.game_NewGameStarted join a game to the board.
		internal Game NewGame(Mode mode)
		{
			Config.GameMode = mode;
			Game g = new Game();
			g.IncomingMessage += m => Messages.Add(m);
			g.NewGameStarted += (a, b) =>
			{
				// On start, ClearEventHandlers drops what was attached and each event listed gets
				// an empty handler again, as the board attaches its own here.
				g.ClearEventHandlers();
				g.CardsOpened += p => { }; g.TricksOpened += p => { }; g.TricksPositionChanged += (p, c) => { };
				g.Called20 += p => { }; g.Called40 += p => { }; g.TurnUpUsed += () => { }; g.TableCleard += () => { };
				g.StockClosed += () => { }; g.CardDrawed += (a1, b1) => { }; g.CardThrowed += (p, c) => { };
				g.StockExhausted += () => { }; g.GameHandOver += () => { }; g.GameOver += () => { };
			};
			g.GameDealed += (a, b) => { };
			// The game is dealt on return: Deal_GivesFiveEachAndTenInStockUnderTheTrump checks the
			// hands right after NewGame.
			g.StartNewGame(true);
			return g;
		}

		internal static Hand Hand(params string[] paths)
		{
			Hand h = new Hand();
			foreach (string p in paths)
				h.Add(new Card { Path = p, CardSuit = Spil.SuitResolver(p), CardRank = Spil.RankResolver(p), Locked = false });
			return h;
		}
	}

	// The rules as Form1 and MainMenu drive them: Game, Player, Computer and Config.
	public class GameTests : GameFixture
	{

		// A hot-seat hand with the given cards, trump suit Herc, p1 on turn.
		Game Position(string[] p1, string[] p2)
		{
			Game g = NewGame(Mode.HvsH);
			g.Player1.PlayersHand = Hand(p1);
			g.Player2.PlayersHand = Hand(p2);
			// Only the trump suit is set. The stock's turned card keeps its dealt suit unless a
			// test sets it.
			g.TrumpG.CardSuit = Suit.Herc;
			g.PlayerOnTurn = g.Player1;
			return g;
		}

		// The hand keeps its cards sorted: a card's slot is found by its name.
		static int At(Player p, string path)
		{
			// First throws if the name is in none of the five slots.
			return Enumerable.Range(0, 5).First(i => p.PlayersHand[i].Path == path);
		}

		static void Play(Game g, Player p, string path)
		{
			// A hand must be opened before a throw, or the throw leaves the table empty, as
			// HotSeat_ThrowNeedsTheHandOpened shows.
			g.OpenCards(p);
			g.ThrowCard(p, At(p, path));
		}

		[Fact]
		public void Deal_GivesFiveEachAndTenInStockUnderTheTrump()
		{
			Game g = NewGame(Mode.HvsH);
			Assert.Equal(5, g.Player1.PlayersHand.CardCount);
			Assert.Equal(5, g.Player2.PlayersHand.CardCount);
			// 5 + 5 + 10 makes 20 cards.
			Assert.Equal(10, g.StockG.CardCount);
			Assert.Equal(g.StockG.VisibleCard.CardSuit, g.TrumpG.CardSuit);
			Assert.StartsWith("G", g.Player1.PlayersHand[0].Path);
		}

		[Fact]
		public void VsComputer_HandsArePlayedToTheEndOfTheGame()
		{
			Game g = NewGame(Mode.HvsC);
			Assert.NotEqual("", g.TableG.FirstCard.Path); // the computer leads the first hand
			// The 20 hands of at most 100 steps turn a stuck rule into a failed assert instead of
			// a hang. Each step clears a trick the computer won, draws while below five with the
			// stock open, or throws the first allowed card.
			for (int hand = 0; hand < 20 && !Messages.Any(m => m.EndsWith("wins the game!!!")); hand++)
			{
				for (int step = 0; step < 100 && !g.HandOver; step++)
				{
					if (g.TableG.SecondCard.Path != "")
						g.ClearTable(); // a trick the computer won: it draws and leads at once
					else if (g.PlayerOnTurn == g.Player1 && g.TableG.FirstCard.Path == "" && g.Player1.PlayersHand.CardCount < 5 && !g.StockG.Closed && !g.StockG.Exhausted)
						g.Draw();
					else
						g.ThrowCard(g.Player1, Enumerable.Range(0, 5).First(i => g.CanThrowCard(g.Player1, i)));
				}
				Assert.True(g.HandOver);
				Assert.EndsWith("wins this hand!", Messages.Last(m => m.EndsWith("hand!")));
				g.Deal();
			}
			Assert.Contains(Messages, m => m.EndsWith("wins the game!!!"));
			Assert.True(g.Player1.GlobalPoints <= 0 || g.Player2.GlobalPoints <= 0);
			Assert.Equal("This game is over! Start new game!", Messages.Last());
		}

		[Fact]
		public void HotSeat_ThrowNeedsTheHandOpened()
		{
			Game g = NewGame(Mode.HvsH);
			Player p = g.PlayerOnTurn;
			g.ThrowCard(p, 0);
			Assert.Equal("", g.TableG.FirstCard.Path);
			Play(g, p, p.PlayersHand[0].Path);
			Assert.NotEqual("", g.TableG.FirstCard.Path);
			Assert.NotSame(p, g.PlayerOnTurn);
		}

		[Theory]
		[InlineData("GPik10", "GPik11", 2)]   // same suit: the higher card
		[InlineData("GPik11", "GHerc2", 2)]   // a trump on a plain card
		[InlineData("GPik10", "GKara11", 1)]  // another plain suit: the leader
		public void Trick_GoesToTheWinnerByTheRules(string lead, string reply, int winner)
		{
			Game g = Position(new[] { lead, "GTref2", "GTref3", "GTref4", "GTref10" }, new[] { reply, "GKara2", "GKara3", "GKara4", "GKara10" });
			Play(g, g.Player1, lead);
			Play(g, g.Player2, reply);
			Assert.Same(winner == 1 ? g.Player1 : g.Player2, g.PlayerOnTurn);
			// The winner's TrickCount is the sum of both resolved ranks. In the first row, 10 + 11
			// gives player 2 21.
			Assert.Equal((int)Spil.RankResolver(lead) + (int)Spil.RankResolver(reply), (winner == 1 ? g.Player1 : g.Player2).PlayersTricks.TrickCount);
		}

		[Fact]
		public void Calls_Give20ForAPairAnd40ForTheTrumpPair()
		{
			Game g = Position(new[] { "GPik3", "GPik4", "GHerc3", "GHerc4", "GTref2" }, new[] { "GKara2", "GKara3", "GKara4", "GKara10", "GKara11" });
			g.OpenCards(g.Player1);
			// The plain Pik pair gives 20 and the trump Herc pair adds 40, so Zvanja shows 60.
			g.Call20(g.Player1);
			Assert.Equal(20, g.Player1.PlayersTricks.TrickCount);
			Assert.False(g.CanThrowCard(g.Player1, At(g.Player1, "GTref2"))); // after a call only the pair may be led
			g.Call40(g.Player1);
			Assert.Equal(60, g.Player1.PlayersTricks.Zvanja);
		}

		[Fact]
		public void ClosedStock_ReplyMustFollowSuitAndBeat()
		{
			Game g = Position(new[] { "GPik4", "GTref2", "GTref3", "GTref4", "GTref10" }, new[] { "GPik2", "GPik11", "GHerc11", "GKara2", "GKara3" });
			g.CloseStock(g.Player2); // not on turn
			Assert.False(g.StockG.Closed);
			g.CloseStock(g.Player1);
			Assert.True(g.StockG.Closed);
			Play(g, g.Player1, "GPik4");
			// Once the stock is closed, a Pik4 lead must be followed and beaten: Pik2 is too low,
			// Pik11 beats it, and trump Herc11 is refused while Pik11 is held.
			Assert.False(g.CanThrowCard(g.Player2, At(g.Player2, "GPik2")));
			Assert.True(g.CanThrowCard(g.Player2, At(g.Player2, "GPik11")));
			Assert.False(g.CanThrowCard(g.Player2, At(g.Player2, "GHerc11")));
		}

		[Fact]
		public void ReplaceTrump_SwapsTheJackWithTheTurnedCard()
		{
			Game g = Position(new[] { "GHerc2", "GTref2", "GTref3", "GTref4", "GTref10" }, new[] { "GKara2", "GKara3", "GKara4", "GKara10", "GKara11" });
			string turned = g.StockVisibleCard;
			// The turned card is given the trump suit Herc before the exchange.
			g.StockG[0].CardSuit = Suit.Herc;
			g.OpenCards(g.Player1);
			g.ReplaceTrump(g.Player1);
			Assert.Equal("GHerc2", g.StockVisibleCard);
			Assert.Equal(turned, g.Player1.PlayersHand[At(g.Player1, turned)].Path);
		}

		[Fact]
		public void Reaching66_WinsTheHand_ThreePointsAgainstNoTricks()
		{
			Game g = Position(new[] { "GHerc11", "GTref2", "GTref3", "GTref4", "GTref10" }, new[] { "GKara2", "GKara3", "GKara4", "GKara10", "GKara11" });
			// 55 plus the trick's 11 + 2 points makes 68, past 66. Player 2 holds no trick.
			g.Player1.PlayersTricks.TrickCount = 55;
			Play(g, g.Player1, "GHerc11");
			Play(g, g.Player2, "GKara2");
			Assert.True(g.HandOver);
			Assert.Equal(4, g.Player1.GlobalPoints);
			Assert.Equal(Config.P1name + " wins this hand!", Messages.Last());
		}

		[Fact]
		public void Config_SavedSettingsAreReadBack()
		{
			string file = Config.Path + "Schnaps.config", saved = File.ReadAllText(file);
			int renamed = 0;
			ConfigEvent changed = () => renamed++;
			Config.PlayerNameChanged += changed;
			try
			{
				// The seven lines are both names, the in and out ports, German suits, background
				// and card border.
				Config.SaveSettings("Carol\nDave\nCOM7: Loopback serial 7\nCOM8: Loopback serial 8\nFalse\nBack2\nFalse\n");
				Config.ReadFromFile();
				Assert.Equal(new[] { "Carol", "Dave", "COM7: Loopback serial 7", "COM8: Loopback serial 8", "False", "Back2" },
					new[] { Config.P1name, Config.P2name, Config.InPort, Config.OutPort, Config.GermanSuit, Config.BackgroundPath });
				Assert.False(Config.CardBorder);
				// Over the save and the read, PlayerNameChanged is raised exactly once.
				Assert.Equal(1, renamed);
			}
			finally
			{
				Config.PlayerNameChanged -= changed;
				File.WriteAllText(file, saved);
				Config.ReadFromFile();
			}
		}

		[Fact]
		public void Config_BadLineIsReportedNotThrown()
		{
			string file = Config.Path + "Schnaps.config", saved = File.ReadAllText(file);
			RemoteEvent report = m => Messages.Add(m);
			try
			{
				// This assumes the saved file holds that text. Its last True becomes unreadable,
				// which ReadFromFile reports through Config.Message.
				File.WriteAllText(file, saved.Replace("True\nBack1\nTrue", "True\nBack1\nmaybe"));
				Config.ReadFromFile(); // no subscriber: nothing thrown
				Config.Message += report;
				Config.ReadFromFile();
				Assert.Equal(new[] { "Error reading settings file!" }, Messages);
			}
			finally
			{
				Config.Message -= report;
				File.WriteAllText(file, saved);
				Config.ReadFromFile();
			}
		}

		[Fact]
		public void Registration_WrongCodeIsRefused()
		{
			Config.DeviceID = "00000000-0000-0000-0000-0123456789ABCDEF";
			Config.UserName = "Alice";
			Config.RegCode = "1234-5678-9012-3456";
			Assert.False(Config.Registered);
			Config.RegCode = "";
			Assert.False(Config.Registered);
		}
	}
}
