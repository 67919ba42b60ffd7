using System;
using System.Collections.Concurrent;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Threading;
using SchnapsLibrary;
using Xunit;

namespace Schnaps.Tests
{
	// Two programs' games linked through the serial-port stand-in (loopback TCP), as Form1 drives them.
	public class LinkTests : GameFixture, IDisposable
	{
		// The UI thread's message queue: the port stand-in posts DataReceived here.
		class Pump : SynchronizationContext
		{
			readonly BlockingCollection<Action> queue = new BlockingCollection<Action>();
			public override void Post(SendOrPostCallback d, object state) { queue.Add(() => d(state)); }
			// Runs what arrives until nothing has for a moment, as a player's pace leaves the link.
			public void Settle()
			{
				Action next;
				while (queue.TryTake(out next, 200)) next();
			}

			public void Until(Func<bool> done, [System.Runtime.CompilerServices.CallerLineNumber] int line = 0)
			{
				DateTime end = DateTime.Now.AddSeconds(10);
				Action next;
				while (!done())
				{
					Assert.True(DateTime.Now < end, "timed out at line " + line + ": " + string.Join(" | ", LinkTests.Current.Messages));
					if (queue.TryTake(out next, 50)) next();
				}
			}
		}

		readonly Pump pump = new Pump();
		static LinkTests Current;
		readonly SynchronizationContext before = SynchronizationContext.Current;
		readonly string saved = File.ReadAllText(Config.Path + "Schnaps.config");
		readonly int comA, comB;
		Game a, b;

		public LinkTests()
		{
			Current = this;
			// Two COM numbers whose TCP ports (47000 + n) are free.
			for (comA = 990; !Free(47000 + comA) || !Free(47001 + comA); comA -= 2) { }
			comB = comA + 1;
		}

		public void Dispose()
		{
			foreach (Game g in new[] { a, b })
				if (g != null) g.Quit();
			File.WriteAllText(Config.Path + "Schnaps.config", saved);
			Config.ReadFromFile();
		}

		// The test's moves run on a "UI thread" whose queue is the pump (xunit's own context is put back after).
		void Linked(Action moves)
		{
			SynchronizationContext.SetSynchronizationContext(pump);
			try { moves(); }
			finally { SynchronizationContext.SetSynchronizationContext(before); }
		}

		static bool Free(int port)
		{
			try { TcpListener l = new TcpListener(IPAddress.Loopback, port); l.Start(); l.Stop(); return true; }
			catch (SocketException) { return false; }
		}

		// Each copy has its own settings file: crossed ports.
		void As(Game g)
		{
			bool isA = g == null ? a == null : g == a;
			Config.SaveSettings((isA ? "Alice" : "Bob") + "\nRemote\n" + "COM" + (isA ? comA : comB) + ":\nCOM" + (isA ? comB : comA) + ":\nTrue\nBack1\nTrue\n");
			Config.ReadFromFile();
		}

		void Connect()
		{
			As(null); a = NewGame(Mode.HvsHBT);
			As(null); b = NewGame(Mode.HvsHBT);
			As(a); a.Connect();
			As(b); b.Connect();
			Assert.Equal(new[] { "Connected successfully!", "Connected successfully!" }, Messages);
		}

		// The deal and then each side's name have arrived (a name must be read alone: it takes the rest of a read).
		void Dealt()
		{
			pump.Until(() => b.StockG != null && a.Player2.Name == "Bob" && b.Player2.Name == "Alice");
		}

		static int Playable(Game g)
		{
			return Enumerable.Range(0, 5).First(i => g.CanThrowCard(g.Player1, i));
		}

		static string Cards(Player p)
		{
			return string.Join(",", Enumerable.Range(0, 5).Select(i => p.PlayersHand[i].Path));
		}

		[Fact]
		public void Link_DealThrowClearAndDrawReachThePeer()
		{
			Linked(() =>
			{
				Connect();
				a.Deal();
				Dealt();
				Assert.Equal(Cards(a.Player1), Cards(b.Player2));
				Assert.Equal(Cards(a.Player2), Cards(b.Player1));
				Assert.Equal(a.StockVisibleCard, b.StockVisibleCard);
				Assert.Same(b.Player1, b.PlayerOnTurn);

				b.ThrowCard(b.Player1, Playable(b));
				pump.Until(() => a.TableG.FirstCard.Path != "");
				a.ThrowCard(a.Player1, Playable(a));
				pump.Until(() => b.TableG.SecondCard.Path != "");
				Assert.Equal(a.TableG.SecondCard.Path, b.TableG.SecondCard.Path);
				Assert.Equal(a.PlayerOnTurn == a.Player1, b.PlayerOnTurn == b.Player2);

				a.ClearTable();
				b.ClearTable();
				Game winner = a.PlayerOnTurn == a.Player1 ? a : b;
				pump.Until(() => a.TableG.FirstCard.Path == "" && b.TableG.FirstCard.Path == "");
				pump.Until(() => { winner.Draw(); return winner.StockG.CardCount == 8; });
				pump.Until(() => a.StockG.CardCount == 8 && b.StockG.CardCount == 8);
				Assert.Equal(Cards(a.Player1), Cards(b.Player2));
			});
		}

		[Fact]
		public void Link_CallsCloseAndTrumpExchangeReachThePeer()
		{
			Linked(() =>
			{
				Connect();
				a.Deal();
				Dealt();
				// The same made-up hand on both sides: Bob (on turn) holds both pairs and the trump jack.
				string[] bob = { "GHerc2", "GHerc3", "GHerc4", "GPik3", "GPik4" };
				b.Player1.PlayersHand = Hand(bob);
				a.Player2.PlayersHand = Hand(bob);
				a.TrumpG.CardSuit = b.TrumpG.CardSuit = Suit.Herc;
				a.StockG[0].CardSuit = b.StockG[0].CardSuit = Suit.Herc;
				string turned = b.StockVisibleCard;

				b.ReplaceTrump(b.Player1);
				pump.Until(() => a.StockVisibleCard == "GHerc2");
				// A call whose sending fails is not made, and after a reconnect it is made again once.
				pump.Settle();
				Environment.SetEnvironmentVariable("SERIAL_TCP_BASE", "70000");
				b.Call20(b.Player1);
				Environment.SetEnvironmentVariable("SERIAL_TCP_BASE", null);
				Assert.Equal("Error transmiting your move! Reconnect and try again!", Messages.Last());
				As(b); b.Connect();
				pump.Settle();
				// Each move waits for the peer's receipt of the one before ("Last move was not received...").
				pump.Until(() => { if (b.Player1.PlayersTricks.TrickCount < 20) b.Call20(b.Player1); return a.Player2.PlayersTricks.TrickCount == 20; });
				pump.Until(() => { if (b.Player1.PlayersTricks.TrickCount < 60) b.Call40(b.Player1); return a.Player2.PlayersTricks.TrickCount == 60; });
				pump.Until(() => { if (!b.StockG.Closed) b.CloseStock(b.Player1); return a.StockG.Closed; });
				Assert.Equal(turned, a.Player2.PlayersHand[Enumerable.Range(0, 5).First(i => a.Player2.PlayersHand[i].Path == turned)].Path);
				Assert.Equal(b.Player1.PlayersTricks.TrickCount, a.Player2.PlayersTricks.TrickCount);
			});
		}

		[Fact]
		public void Link_HandPlayedToTheEnd_SecondDealtByTheOtherSide()
		{
			Linked(() =>
			{
				Connect();
				a.Deal();
				Dealt();
				for (int step = 0; step < 200 && !(a.HandOver && b.HandOver); step++)
				{
					Game mover = a.PlayerOnTurn == a.Player1 ? a : b;
					if (a.TableG.SecondCard.Path != "" && b.TableG.SecondCard.Path != "")
					{
						a.ClearTable();
						pump.Settle();
						b.ClearTable();
					}
					else if (mover.Player1.PlayersHand.CardCount < 5 && !mover.StockG.Closed && !mover.StockG.Exhausted)
						mover.Draw();
					else
						mover.ThrowCard(mover.Player1, Playable(mover));
					pump.Settle();
				}
				Assert.True(a.HandOver && b.HandOver);
				Assert.Equal(a.Player1.GlobalPoints, b.Player2.GlobalPoints);
				Assert.Equal(a.Player2.GlobalPoints, b.Player1.GlobalPoints);

				a.Deal();
				Assert.Equal("Bob is on turn to deal cards!", Messages.Last());
				b.Deal();
				pump.Until(() => !a.HandOver);
				pump.Until(() => b.Player2.Name == "Alice");
				Assert.Equal(Cards(b.Player1), Cards(a.Player2));
				Assert.DoesNotContain(Messages, m => m.StartsWith("Game is corrupted"));
			});
		}

		[Fact]
		public void Link_ThrowIsRefusedUntilThePeerClearedTheTable()
		{
			Linked(() =>
			{
				Connect();
				a.Deal();
				Dealt();
				b.CloseStock(b.Player1); // no drawing: the trick's winner leads at once
				pump.Settle();
				b.ThrowCard(b.Player1, Playable(b));
				pump.Settle();
				a.ThrowCard(a.Player1, Playable(a));
				pump.Settle();
				Game winner = a.PlayerOnTurn == a.Player1 ? a : b;
				winner.ClearTable();
				pump.Settle();
				winner.ThrowCard(winner.Player1, Playable(winner));
				Assert.Equal("Your opponent did not clear the table!", Messages.Last());
				Assert.Equal("", winner.TableG.FirstCard.Path);
			});
		}

		[Fact]
		public void Link_JoinedCommandsAreSplitAndNameComesLast()
		{
			Linked(() =>
			{
				Connect();
				OpenNETCF.IO.Serial.Port raw = new OpenNETCF.IO.Serial.Port("COM" + comB + ":");
				raw.Open();
				raw.Output = System.Text.Encoding.ASCII.GetBytes("TxOKClrTNameZed");
				pump.Until(() => b.Player2.Name == "Zed");
				// A deal that arrives in two reads is dealt whole.
				string deal = "Deal77" + string.Join(",", new[] { "Herc", "Kara", "Pik", "Tref" }.SelectMany(s => new[] { "2", "3", "4", "10", "11" }.Select(r => "G" + s + r)));
				raw.Output = System.Text.Encoding.ASCII.GetBytes(deal.Substring(0, 70));
				pump.Settle();
				raw.Output = System.Text.Encoding.ASCII.GetBytes(deal.Substring(70));
				pump.Until(() => b.StockG != null);
				Assert.Equal("GHerc11,GHerc10,GHerc4,GHerc3,GHerc2", Cards(b.Player1));
				raw.Dispose();
			});
		}

		[Fact]
		public void Link_ConnectWithNoPeerFails()
		{
			Linked(() =>
			{
				As(null);
				a = NewGame(Mode.HvsHBT);
				As(a);
				a.Connect();
				Assert.StartsWith("Failed to connect!", Messages.Last());
			});
		}
	}
}
