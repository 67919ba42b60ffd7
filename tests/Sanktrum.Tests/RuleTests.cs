// The rules the network jobs rest on: framing, parameters, packing, records, fog, paths, error paths.
using System;
using System.IO;
using Sanktrum.Shared;
using Sanktrum.TCP;
using Sanktrum.TransmitTypes;
using ICSharpCode.SharpZipLib.Zip.Compression.Streams;
using Xunit;
using static Sanktrum.Tests.Program;

namespace Sanktrum.Tests
{
	/// <summary>
	/// Joins the shared program collection, because BodiesAbove32BytesGoZlibPacked and
	/// DuplicatePacketIdIsAnError call Start and OnSmallMap calls Offline, and these need the one
	/// program that ProgramEnd closes after the last test.
	/// </summary>
	[Collection("program")]
	public class RuleTests
	{
		[Fact]
		public void PacketFramesHeaderIdCommandParamsAndData()
		{
			CTCPCmd c = new CTCPCmd(TCP_CMD.CMD_MOVE_UNIT);
			c.SetP(1, 0x11223344);
			c.Attach(new byte[] { 9, 8 });
			c.PacketId = 2;
			// As FakeServer.Expect reads them, header flags 0x08 and 0x04 announce a one-byte
			// parameter length (4) and a two-byte data length (2, 0). The command and P1 follow
			// low byte first.
			Assert.Equal(new byte[] { 0x80 | 0x20 | 0x08 | 0x04, 0xFF, 0x01, 4, 0x44, 0x33, 0x22, 0x11, 2, 0, 9, 8 }, c.RawPacket());
		}

		[Fact]
		public void ParametersShareTenFourByteSlots()
		{
			CTCPCmd c = new CTCPCmd(TCP_CMD.CMD_VERSION);
			c.SetPW(2, 2, 0xABCD);
			c.SetPB(3, 2, 7);
			// Indices count from 1 at the low end. Word 2 is the upper half, so 0xABCD reads back
			// as 0xABCD0000. Byte 2 is the high byte of word 1, so 7 reads back as 0x0700.
			Assert.Equal(0xABCD0000u, c.GetP(2));
			Assert.Equal(0x0700, c.GetPW(3, 1));
			Assert.Equal(10, c.PacketLength - 1);
		}

		[Fact]
		public void BodiesAbove32BytesGoZlibPacked()
		{
			Start();
			using (FakeServer f = new FakeServer())
			{
				CTCPSession s = new CTCPSession();
				s.Connect(f.Host, 8887);
				f.Accept();
				CTCPCmd small = new CTCPCmd(TCP_CMD.CMD_PING);
				small.Attach(new byte[30]);
				s.Send(small);
				// 30 data bytes stay unpacked (flag 0x02 clear). The 32 bytes drained next are the
				// two-byte data length plus those 30 bytes.
				Assert.Equal(0, f.Read(3)[0] & 0x02);
				f.Read(32);
				CTCPCmd big = new CTCPCmd(TCP_CMD.CMD_PERSONAL_INFO2);
				byte[] data = new byte[186];
				data[5] = 42;
				big.Attach(data);
				s.Send(big);
				// A packed header is 7 bytes: packed length at offset 3, then unpacked length at
				// offset 5. That length is 188, the two-byte prefix plus 186 data bytes.
				byte[] h = f.Read(7);
				Assert.Equal(0x02, h[0] & 0x02);
				Assert.Equal(188, BitConverter.ToUInt16(h, 5));
				byte[] body = new byte[188];
				new InflaterInputStream(new MemoryStream(f.Read(BitConverter.ToUInt16(h, 3)))).Read(body, 0, 188);
				// The inflated body starts with that prefix, 186 as 186 0, so data[5] sits at
				// body[7].
				Assert.Equal("186 0 42", body[0] + " " + body[1] + " " + body[7]);
				s.Disconnect();
			}
		}

		[Fact]
		public void RecordsRoundTrip()
		{
			AuthorizeInfo a = new AuthorizeInfo();
			a.id = 1001; a.id_game = 7; a.sz_password = "alpha"; a.sz_id_ide = "guid";
			AuthorizeInfo a2 = (AuthorizeInfo)new AuthorizeInfo().Parse(a.ToData());
			Assert.Equal("1001 7 alpha guid 80", a2.id + " " + a2.id_game + " " + a2.sz_password + " " + a2.sz_id_ide + " " + a.ToData().Length);
			Unit u = new Unit();
			u.id = 5; u.id_tbl_player = 6; u.x = 300; u.y = 2; u.rov = 3; u.hp_full = 10; u.misc_0 = 1;
			Unit u2 = (Unit)new Unit().Parse(u.ToData());
			// misc_0 set to 1 reads back through sentry as True. The last numbers are the fixed
			// sizes ToData writes: 80, 32 and 125 bytes.
			Assert.Equal("5 6 300 2 3 10 True 32", u2.id + " " + u2.id_tbl_player + " " + u2.x + " " + u2.y + " " + u2.rov + " " + u2.hp_full + " " + u2.sentry + " " + u.ToData().Length);
			PartyDescription p = new PartyDescription();
			p.id = 7; p.sz_game_name = "Party"; p.size_x = 40; p.size_y = 13; p.castles_left = 3;
			PartyDescription p2 = (PartyDescription)new PartyDescription().Parse(p.ToData());
			Assert.Equal("7 Party 40 13 3 125", p2.id + " " + p2.sz_game_name + " " + p2.size_x + " " + p2.size_y + " " + p2.castles_left + " " + p.ToData().Length);
			Castle c = new Castle();
			c.id = 11; c.name = "K\u00f6nigsburg"; c.owner = "J\u00f6rg"; c.kingdom = "Kingdom";
			Castle c2 = (Castle)new Castle().Parse(c.ToData());
			Assert.Equal("11 K\u00f6nigsburg J\u00f6rg Kingdom", c2.id + " " + c2.name + " " + c2.owner + " " + c2.kingdom);
		}

		/// <summary>Runs a rule on a small game of the shared state while the program is offline.</summary>
		static void OnSmallMap(Action a)
		{
			// The game is changed only while offline, and the finally puts all four fields back to
			// null even when the rule fails.
			Offline();
			Ui(delegate
			{
				SH.Party = new PartyDescription();
				SH.Party.size_x = 12;
				SH.Party.size_y = 13;
				SH.Map = new byte[12, 13];
				SH.Fog = new sbyte[12, 13];
				SH.Units = new CUnits(12, 13);
				try { a(); }
				finally { SH.Party = null; SH.Map = null; SH.Fog = null; SH.Units = null; }
			});
		}

		[Fact]
		public void FogCountsViewersOverTheClampedSquare()
		{
			OnSmallMap(delegate
			{
				// Reading the arguments as x, y, radius and amount: 0,0 covers 0..2 after clamping
				// and 3,3 covers 2..4, so 2,2 counts 2 and 3,0 none. 11,12 clamps to 10..11 by
				// 11..12, leaving 9,12 at 0.
				SH.SetFog(0, 0, 2, 1);
				SH.SetFog(3, 3, 1, 1);
				SH.SetFog(11, 12, 1, -1);
				Assert.Equal("1 2 0 1 -1 0", SH.Fog[0, 0] + " " + SH.Fog[2, 2] + " " + SH.Fog[3, 0] + " " + SH.Fog[4, 4] + " " + SH.Fog[11, 12] + " " + SH.Fog[9, 12]);
			});
		}

		[Fact]
		public void PathIsPlannedStepByStepWithinTheTurnsLeft()
		{
			OnSmallMap(delegate
			{
				SH.UID = 9;
				Unit u = new Unit();
				u.id = 1; u.id_tbl_player = 9; u.x = 2; u.y = 2; u.turns_real = 2;
				SH.Units.Add(u);
				SH.Units.FindPath(2, 2, 2, 2);
				// 5,3 is three steps away but turns_real is 2, so the path keeps two steps, the
				// first diagonal, and the status is still ReadyToGo.
				SH.Units.FindPath(2, 2, 5, 3);
				Assert.Equal(CUnits.EPathStatus.ReadyToGo, SH.Units.PathStatus);
				Assert.Equal("{X=3,Y=3} {X=4,Y=3}", string.Join(" ", Array.ConvertAll(u.path.ToArray(), o => o.ToString())));
			});
		}

		[Fact]
		public void DuplicatePacketIdIsAnError()
		{
			Start();
			using (FakeServer f = new FakeServer())
			{
				CTCPSession s = new CTCPSession();
				s.Connect(f.Host, 8887);
				f.Accept();
				// An explicit id leaves FakeServer's counter alone. The same id twice yields
				// NETWORK_ERROR with UTF-16 text.
				f.Send(new CTCPCmd(TCP_CMD.SVR_PONG), 1);
				Assert.Equal(TCP_CMD.SVR_PONG, s.Recv().Cmd);
				f.Send(new CTCPCmd(TCP_CMD.SVR_PONG), 1);
				CTCPCmd e = s.Recv();
				Assert.Equal(TCP_CMD.NETWORK_ERROR, e.Cmd);
				Assert.Contains("Duplicate packet!", System.Text.Encoding.Unicode.GetString(e.GetData()));
				s.Disconnect();
			}
		}
	}
}
