/*
 * Runs the client side of a TCP game session on one blocking loop. DoNetwork connects and then
 * sends either the registration command held in cmd, or an authorization and version pair. It then
 * receives commands one at a time until Shared.SH.Flag leaves NetworkRunning. Each command is
 * dispatched by Shared.SH.RState: Logged handles login, registration, party list and artefact
 * cache traffic, while Ready keeps map, units, castles, players, gold, messages and the build menu
 * in step with the server. Handlers change Shared.SH state and report through Post or Output, and
 * a handler that throws posts DisconnectAsterik naming its command. Replies go out with tcp.Post,
 * and the parameterless tcp.Send is repeated after every received command until it returns false.
 */
using System;
using System.Text;

using Solnevo = Sanktrum;
namespace Sanktrum
{
	/// <summary>
	/// All members are static, so one session's state is shared by the whole process; DoNetwork is
	/// the entry point, and Connect and Authorize are its private steps.
	/// </summary>
	public class Network
	{
        /// <summary>
        /// Shared command object. If its Cmd is CMD_REGISTER_USER when DoNetwork starts, it is sent
        /// unchanged as the registration request; otherwise Authorize reuses it to build the login
        /// commands. From then on each Recv replaces it with the latest received command.
        /// </summary>
        public static TCP.CTCPCmd cmd = new Solnevo.TCP.CTCPCmd();


		/// <summary>
		/// Blocks the calling thread for the whole session. It ends by posting QuitNetwork on every
		/// path except the early return taken when a session is already running.
		/// </summary>
		public static void DoNetwork()
		{
			// Set by the first SVR_GOLD_SYNC after a login, so CMD_GET_OFFLINE_MESSAGES is
			// requested once per login; both login replies reset it.
			bool		first_after_users_end = false;
			// Becomes true when a notice containing "messages ended." arrives. Until then notices
			// and private messages are shown without ringout.wav, so the offline backlog stays
			// silent. Only SVR_LOGIN_YES_NEW resets it.
			bool		first_after_msgs_end = false;
			
			// Guards against a second concurrent session: if the loop is already running, the call
			// returns at once and posts nothing.
			if (Shared.SH.Flags.NetworkRunning == Shared.SH.Flag)
				return;

			// The flag is set before connecting so that Connect and Authorize can switch it to
			// NetworkToAbort; each later check of NetworkRunning then skips the remaining steps.
			Shared.SH.Flag = Shared.SH.Flags.NetworkRunning;
			Network.Connect();

			if (Shared.SH.Flags.NetworkRunning == Shared.SH.Flag)
			{
				// A registration request needs no login, so the prepared cmd goes out as it is;
				// any other Cmd value means a normal login through Authorize.
				if (TCP.TCP_CMD.CMD_REGISTER_USER != cmd.Cmd)
					Network.Authorize();
				else
					Shared.SH.tcp.Send(cmd);
			}

			// The receive loop starts only if neither Connect nor Authorize changed the flag.
			if (Shared.SH.Flags.NetworkRunning == Shared.SH.Flag)
			{
				do
				{
					// The timer runs only while Recv blocks, so it measures time spent waiting on
					// the server.
					// A desktop timer only runs when started on its window's thread, so both switches are
					// made there, in order.
					Shared.ShGui.pLoginFrm.BeginInvoke(new System.Windows.Forms.MethodInvoker(delegate { Shared.ShGui.pLoginFrm.badTimer.Enabled = true; }));
					// Blocks until the server sends a command, which then replaces the static cmd.
					cmd = Shared.SH.tcp.Recv();
					// After QuitNetwork the login form may already be closed, and QuitNetwork stops the timer itself.
					if (Shared.SH.Flags.NetworkRunning == Shared.SH.Flag)
						Shared.ShGui.pLoginFrm.BeginInvoke(new System.Windows.Forms.MethodInvoker(delegate { Shared.ShGui.pLoginFrm.badTimer.Enabled = false; }));

					// If the flag changed while Recv was waiting, the command just received is
					// dropped and the loop ends.
					if (Shared.SH.Flags.NetworkRunning != Shared.SH.Flag)
						break;

					// While RState is Working, the received command is held here and polled once a
					// second until RState changes. Both login replies below set Working just
					// before posting PrepareClient.
					while (Shared.SH.RunState.Working == Shared.SH.RState)
						System.Threading.Thread.Sleep(1000);

					// Logged is the login phase: only authorization, registration, party list and
					// artefact replies and broadcast texts are acted on, and every other command
					// falls to default and is dropped.
					if (Shared.SH.RunState.Logged == Shared.SH.RState)
					{
						switch (cmd.Cmd)
						{
							case TCP.TCP_CMD.SVR_AUTHORIZE_SUCCESSFULL:
								Shared.SH.Post(Shared.SH.State.AuthSuccess);
								break;

							case TCP.TCP_CMD.SVR_REGISTRATION_FAILED:
								Shared.SH.Post(Shared.SH.State.JoinFailed);
								Shared.SH.Post(Shared.SH.State.DisconnectAsterik, "Registration failed.");
								break;
						
							// The new UIN from GetP(1) is printed in the message and also passed
							// as an extra argument of the post.
							case TCP.TCP_CMD.SVR_REGISTRATION_SUCCESSFULL:
								Shared.SH.Post(Shared.SH.State.JoinFailed);
								Shared.SH.Post(Shared.SH.State.DisconnectAsterik, "Registration was successfull. Your new Solnevo UIN:\n" + cmd.GetP(1).ToString(), cmd.GetP(1));
								break;

							case TCP.TCP_CMD.SVR_AUTHORIZE_FAILED:
								Shared.SH.Post(Shared.SH.State.JoinFailed);
								Shared.SH.Post(Shared.SH.State.DisconnectAsterik, "Invalid username or password.\nAuthorization failed.");
								break;

							case TCP.TCP_CMD.SVR_GAME_DESC:
								try
								{
									// The party list is rebuilt from scratch on every
									// SVR_GAME_DESC.
									Shared.SH.Parties.Clear();
									
									TransmitTypes.PartyDescription		par;
									// GetP(1) gives the record count, and chunk c holds party c in
									// par.Size bytes. A party is kept only when castles_left is
									// above 0 or player_exists is nonzero.
									for (int c=0; c<cmd.GetP(1); c++)
									{
										par = new TransmitTypes.PartyDescription();
										par.Parse(cmd.GetDataChunk(c, par.Size));
										if (par.castles_left>0 || par.player_exists != 0)
											Shared.SH.Parties.Add(par);
									}
										
									Shared.SH.Post(Shared.SH.State.GamesDesc);

									// A GetPB(2, 1) of 0 adds a warning after the party list has
									// been posted.
									if (cmd.GetPB(2, 1) == 0)
									{
										Shared.SH.Post(Shared.SH.State.Asterik,
											"You're running SOLNEVO under user password!!!");
									}
								}
								catch
								{
									Shared.SH.Post(Shared.SH.State.DisconnectAsterik, "Error: TCP_CMD.SVR_GAME_DESC");
								}
								break;

							case TCP.TCP_CMD.SVR_LOGIN_YES_NEW:
								try
								{
									// Both per-login flags are reset, so the offline-message
									// request and the sound suppression start over for this login.
									first_after_users_end = false;
									first_after_msgs_end = false;
									
									// The UID comes from GetP(1) and the name from the data area,
									// with trailing NUL characters trimmed. Setting Working makes
									// the loop hold the next command until RState changes.
									// PrepareClient receives the two values from parameter 3.
									Shared.SH.UID = cmd.GetP(1);
									Shared.SH.PlayerName = Encoding.Default.GetString(cmd.GetData(), 0, cmd.DataLength).Trim('\0');
									Shared.SH.RState = Shared.SH.RunState.Working;
									Shared.SH.Post(Shared.SH.State.PrepareClient, "",
										cmd.GetPW(3, 1), cmd.GetPW(3, 2));
								}
								catch
								{
									Shared.SH.Post(Shared.SH.State.DisconnectAsterik, "Error: TCP_CMD.SVR_LOGIN_YES_NEW");
								}
								break;

							case TCP.TCP_CMD.SVR_LOGIN_YES_JOIN:
								try
								{
									// Unlike SVR_LOGIN_YES_NEW, only the user flag is reset here,
									// and PrepareClient receives its two values from parameter 2
									// instead of 3.
									first_after_users_end = false;
									
									Shared.SH.UID = cmd.GetP(1);
									Shared.SH.PlayerName = Encoding.Default.GetString(cmd.GetData(), 0, cmd.DataLength).Trim('\0');
									Shared.SH.RState = Shared.SH.RunState.Working;

									Shared.SH.Post(Shared.SH.State.PrepareClient, "",
										cmd.GetPW(2, 1), cmd.GetPW(2, 2));
								}
								catch
								{
									Shared.SH.Post(Shared.SH.State.DisconnectAsterik, "Error: TCP_CMD.SVR_LOGIN_YES_JOIN");
								}
								break;

							case TCP.TCP_CMD.SVR_LOGIN_NO_UNIQUE_UIN:
								Shared.SH.Post(Shared.SH.State.JoinFailed);
								Shared.SH.Post(Shared.SH.State.Asterik, "You can not login at the moment, your UIN is been used by someone else.");
								break;

							case TCP.TCP_CMD.SVR_LOGIN_NO_UNIQUE_LOGIN:
								Shared.SH.Post(Shared.SH.State.JoinFailed);
								Shared.SH.Post(Shared.SH.State.Asterik, "Only one account per map allowed.");
								break;

							case TCP.TCP_CMD.NETWORK_ERROR:
								Shared.SH.Post(Shared.SH.State.JoinFailed);
								// This error text is decoded as UTF-16 with Encoding.Unicode,
								// while the other texts in this loop use Encoding.Default.
								Shared.SH.Post(Shared.SH.State.DisconnectAsterik, Encoding.Unicode.GetString(cmd.GetData(), 0, cmd.DataLength));
								break;

							case TCP.TCP_CMD.SVR_ASTERIK_MESSAGE:
							case TCP.TCP_CMD.CMD_ROOT_BROADCAST_MESSAGE:
								string		text;
								// Broadcasts are shown in both the Logged and Ready states; this
								// text is not trimmed of NUL characters.
								text = Encoding.Default.GetString(cmd.GetData(), 0, cmd.DataLength);
								Shared.SH.Post(Shared.SH.State.Asterik, text);
								break;

							case TCP.TCP_CMD.SVR_ARTS_DESC:
								try
								{
									// Artefact descriptions cached on disk under Path\cache are
									// loaded first, so only those that are missing or differ need
									// a server request.
									System.IO.DirectoryInfo		dir = new System.IO.DirectoryInfo(Shared.SH.Path + "\\cache");
									try
									{
										// A missing directory or a file that fails to load stops
										// the scan silently and keeps the entries added so far.
										// The list is not cleared before loading.
										System.IO.FileInfo[]		files = dir.GetFiles("*.art");
										foreach(System.IO.FileInfo file in files)
										{
											TransmitTypes.ArtefactInfo info = new TransmitTypes.ArtefactInfo();
											info.LoadFromFile(file.FullName);
											Shared.SH.Artefacts.Add(info);
										}
									}
									catch
									{
									}
									// Sorting is required before BinarySearch below; with the null
									// comparer the lookup uses ArtefactInfo's own comparison, and
									// key carries only the id.
									Shared.SH.Artefacts.Sort();

									// One TPiInfo and one search key are reused for every record;
									// only the key's id is set before each search.
									TransmitTypes.TPiInfo		pi = new Solnevo.TransmitTypes.TPiInfo();
									TransmitTypes.ArtefactInfo		key = new Solnevo.TransmitTypes.ArtefactInfo();
									// Each of the GetP(1) records triggers CMD_ART_REQUEST unless
									// the cached entry with that id has timet equal to the
									// record's team. For example, id 7 cached with timet 3 is
									// skipped when sent with team 3 but requested when sent with
									// team 4.
									for (int i=0; i<cmd.GetP(1); i++)
									{
										pi.Parse(cmd.GetDataChunk(i, pi.Size));
										key.id = pi.id;
										// A negative index means no cached entry has this id, so
										// the artefact is requested.
										int			index = Shared.SH.Artefacts.BinarySearch(0, Shared.SH.Artefacts.Count, key, null);
										if (index>=0 && ((TransmitTypes.ArtefactInfo)Shared.SH.Artefacts[index]).timet == pi.team)
											continue;

										TCP.CTCPCmd		cc = new Solnevo.TCP.CTCPCmd(TCP.TCP_CMD.CMD_ART_REQUEST);
										cc.SetP(1, pi.id);
										Shared.SH.tcp.Post(cc);
									}
								}
								catch
								{
									Shared.SH.Post(Shared.SH.State.DisconnectAsterik, "Error: TCP_CMD.SVR_ARTS_DESC");
								}
								break;
							
							case TCP.TCP_CMD.SVR_ART_INFO:
								try
								{
									TransmitTypes.ArtefactInfo		info = null;
									info = new Solnevo.TransmitTypes.ArtefactInfo();
									// The received description is written to the cache file before
									// it replaces the in-memory entry.
									info.Parse(cmd.GetData());
									info.SaveToFile();

									// Remove drops an entry equal to info, if there is one, before
									// Add. The sort keeps the list ordered for the BinarySearch
									// used by SVR_ARTS_DESC.
									Shared.SH.Artefacts.Remove(info);
									Shared.SH.Artefacts.Add(info);
									Shared.SH.Artefacts.Sort();
								}
								catch
								{
									Shared.SH.Post(Shared.SH.State.DisconnectAsterik, "Error: SVR_ART_INFO");
								}
								break;

							default:
								break;
						}
					}
					else if (Shared.SH.RunState.Ready == Shared.SH.RState)
					{

						// Ready is the in-game state: the command updates the shared game state
						// and the interface.
						switch (cmd.Cmd)
						{
							// assynchronous server messages
							case TCP.TCP_CMD.SVR_ASTERIK_MESSAGE:
							case TCP.TCP_CMD.CMD_ROOT_BROADCAST_MESSAGE:
								string		asterik_text;
								asterik_text = Encoding.Default.GetString(cmd.GetData(), 0, cmd.DataLength);
								Shared.SH.Post(Shared.SH.State.Asterik, asterik_text);
								break;
							
							// Handled the same way as in the Logged state.
							case TCP.TCP_CMD.SVR_ART_INFO:
								try
								{
									TransmitTypes.ArtefactInfo		info = null;
									info = new Solnevo.TransmitTypes.ArtefactInfo();
									info.Parse(cmd.GetData());
									info.SaveToFile();

									Shared.SH.Artefacts.Remove(info);
									Shared.SH.Artefacts.Add(info);
									Shared.SH.Artefacts.Sort();
								}
								catch
								{
									Shared.SH.Post(Shared.SH.State.DisconnectAsterik, "Error: SVR_ART_INFO");
								}
								break;

							case TCP.TCP_CMD.SVR_MAP:
								int			i2 = 0;
								TransmitTypes.MapPoint	mp = new TransmitTypes.MapPoint();
								int			size_w = mp.Size;
								// The record count is DataLength divided by the MapPoint size,
								// rounded down, so a trailing partial record is ignored. One
								// MapPoint object is reused for every record.
								int			map_count = cmd.DataLength / size_w;
								
								try
								{
									for	(i2 = 0; i2 < map_count; i2++)
									{
										mp.Parse(cmd.GetDataChunk(i2, size_w));
										// Each record writes its height into Map at its x and y; a
										// single Redraw follows the whole batch.
										Shared.SH.Map[mp.x, mp.y] = mp.height;
									}

									Shared.SH.Post(Shared.SH.State.Redraw);
								}
								catch
								{
									Shared.SH.Post(Shared.SH.State.DisconnectAsterik, "Error: TCP_CMD.SVR_MAP");
								}
								break;

							case TCP.TCP_CMD.SVR_PLAYER_REQUEST2:
								try
								{
									TransmitTypes.PlayerInfo		new_info, old_info;

									new_info = new Solnevo.TransmitTypes.PlayerInfo();
									// The received entry replaces any stored entry with the same
									// UID, and RemoveRequest clears any pending request for that
									// UID.
									new_info.Parse(cmd.GetData());
									old_info = Shared.SH.Players[new_info.UID];
									Shared.SH.Players.Remove(new_info.UID);
									Shared.SH.Players.RemoveRequest(new_info.UID);
									Shared.SH.Players.Add(new_info);
									Shared.SH.Post(Shared.SH.State.Redraw);
								}
								catch
								{
									Shared.SH.Post(Shared.SH.State.DisconnectAsterik, "Error: TCP_CMD.SVR_PLAYER_REQUEST2");
								}
								break;
								
							case TCP.TCP_CMD.SVR_ARMY_SYNC:
								TCP.CTCPCmd						cm = new Solnevo.TCP.CTCPCmd(TCP.TCP_CMD.CMD_MAP);
								TransmitTypes.Transmitter	transmitter;
								transmitter = new Solnevo.TransmitTypes.Transmitter();
								
								// The unit count assumes 32-byte records: for example, 100 bytes
								// give 3 units, and the last 4 bytes are ignored.
								int				count1 = cmd.DataLength / 32;
								TransmitTypes.Unit		unit1 = null;
								try
								{
									for (int i=0; i<count1; i++)
									{
										unit1 = new Solnevo.TransmitTypes.Unit();
										unit1.Parse(cmd.GetDataChunk(i, unit1.Size));
										TransmitTypes.PlayerInfo	player;

										// Units of other players take their owner name from the
										// known player entry, if there is one, and every non-ally
										// is marked as an enemy. The player's own units take
										// PlayerName.
										player = Shared.SH.Players.CheckPlayerInfo(unit1);
										if (Shared.SH.UID != unit1.id_tbl_player)
										{
											if (null != player)
												unit1.owner = player.name;
											if (Solnevo.TransmitTypes.Relation.Ally != unit1.relation)
												unit1.enemy = 1;
										}
										else
											unit1.owner = Shared.SH.PlayerName;
										
										// Units are added with AddSimple one by one, and the list
										// is sorted once after the loop.
										Shared.SH.Units.AddSimple(unit1);

										
										// Only units left with enemy 0 reveal fog around them, and
										// their map requests are collected in transmitter.
										if (unit1.enemy == 0)
										{
											Shared.SH.SetFog(unit1.x, unit1.y, unit1.rov, 1);
											transmitter.Add(Shared.SH.MapRequest(unit1.x, unit1.y, unit1.rov));
										}

										// Map requests are sent in batches. When the collected
										// Size passes 10000, it is posted as one CMD_MAP and a
										// fresh transmitter starts; whatever remains is posted
										// after the loop.
										if (transmitter.Size > 10000)
										{
											cm = new Solnevo.TCP.CTCPCmd(TCP.TCP_CMD.CMD_MAP);
											cm.Attach(transmitter.ToData());
											Shared.SH.tcp.Post(cm);
											transmitter = new Solnevo.TransmitTypes.Transmitter();
										}
									}

									if (transmitter.Size>0)
									{
										cm = new Solnevo.TCP.CTCPCmd(TCP.TCP_CMD.CMD_MAP);
										cm.Attach(transmitter.ToData());
										Shared.SH.tcp.Post(cm);
									}
									
									Shared.SH.Units.Sort();
								}
								catch
								{
									Shared.SH.Post(Shared.SH.State.DisconnectAsterik, "Error: TCP_CMD.SVR_ARMY_SYNC");
								}
								break;

							case TCP.TCP_CMD.SVR_UNIT_SYNC_OWN:
								TransmitTypes.Unit		unit_own;
								try
								{
									unit_own = new Solnevo.TransmitTypes.Unit();
									// The same data buffer is parsed twice: once for the unit
									// fields and once for its artefacts.
									unit_own.Parse(cmd.GetData());
									unit_own.ParseArtefacts(cmd.GetData());

									TransmitTypes.Unit		old_unit_own;
									// A unit already at that position with the same id is updated
									// in place, so existing references to it see the new values.
									// Its old fog is first taken back with -1 using the old rov,
									// and it keeps its own csentry.
									old_unit_own = Shared.SH.Units[unit_own.x, unit_own.y];
									unit_own.enemy = 0;
									unit_own.owner = Shared.SH.PlayerName;
									if (null != old_unit_own && old_unit_own.id==unit_own.id)
									{
										Shared.SH.SetFog(unit_own.x, unit_own.y, old_unit_own.rov, -1);
										unit_own.csentry = old_unit_own.csentry;
										old_unit_own.CopyFrom(unit_own);
									}
									else
										Shared.SH.Units.Add(unit_own);

									// Fog for the current state is added and the surroundings
									// requested whichever branch ran, which balances the -1
									// applied above.
									Shared.SH.SetFog(unit_own.x, unit_own.y, unit_own.rov, 1);
									Shared.SH.SendMapRequest(Shared.SH.MapRequest(unit_own.x, unit_own.y));
									Shared.SH.Post(Shared.SH.State.Redraw);
								}
								catch
								{
									Shared.SH.Post(Shared.SH.State.DisconnectAsterik, "Error: TCP_CMD.SVR_UNIT_SYNC_OWN");
								}
								break;
								
							case TCP.TCP_CMD.SVR_UNIT_SYNC_HIDE:
								TransmitTypes.Unit		hiding_unit;
								try
								{
									// The position comes from parameter 1, and a missing unit is
									// ignored without a redraw. Only units with enemy 0 added fog,
									// so only they take it back.
									hiding_unit = Shared.SH.Units[cmd.GetPW(1, 1), cmd.GetPW(1, 2)];
									if (null != hiding_unit)
									{
										if (hiding_unit.enemy==0)
											Shared.SH.SetFog(hiding_unit.x, hiding_unit.y, hiding_unit.rov, -1);
										Shared.SH.Units.Remove(hiding_unit);
										Shared.SH.Post(Shared.SH.State.Redraw);
									}
								}
								catch
								{
									Shared.SH.Post(Shared.SH.State.DisconnectAsterik, "Error: TCP_CMD.SVR_UNIT_SYNC_HIDE");
								}
								break;
								
							case TCP.TCP_CMD.SVR_UNIT_SYNC_ENEMY:
								TransmitTypes.Unit		unit_enemy;
								try
								{
									unit_enemy = new Solnevo.TransmitTypes.Unit();
									unit_enemy.Parse(cmd.GetData());
									unit_enemy.ParseArtefacts(cmd.GetData());
									
									TransmitTypes.Unit		old_unit_enemy;
									
									old_unit_enemy = Shared.SH.Units[unit_enemy.x, unit_enemy.y];

									// An id_tbl_player of 0 marks a rebel unit, which has no
									// player entry to look up.
									if (unit_enemy.id_tbl_player == 0)  // Rebel
									{
										unit_enemy.owner = "Rebel";
									}
									else
									{
										TransmitTypes.PlayerInfo		player;
										player = Shared.SH.Players.CheckPlayerInfo(unit_enemy);
										if (null != player)
											unit_enemy.owner = player.name;
									}

									// Allies reveal fog and request the map around them like own
									// units. Other units keep only bits 2 and 3 of misc_0 (mask
									// 12), are marked enemy and get turns_real set to 0.
									if (unit_enemy.relation==TransmitTypes.Relation.Ally)
									{
										Shared.SH.SetFog(unit_enemy.x, unit_enemy.y, unit_enemy.rov, 1);
										unit_enemy.enemy = 0;

										Shared.SH.SendMapRequest(Shared.SH.MapRequest(unit_enemy.x, unit_enemy.y));
									}
									else
									{
										unit_enemy.misc_0 &= 12;
										unit_enemy.enemy = 1;
										unit_enemy.turns_real = 0;
									}

									// An existing unit with the same id at that position is
									// updated in place; otherwise the received unit is added.
									if (null != old_unit_enemy && old_unit_enemy.id==unit_enemy.id)
									{
										old_unit_enemy.CopyFrom(unit_enemy);
									}
									else
										Shared.SH.Units.Add(unit_enemy);

									Shared.SH.Post(Shared.SH.State.Redraw);
								}
								catch
								{
									Shared.SH.Post(Shared.SH.State.DisconnectAsterik, "Error: TCP_CMD.SVR_UNIT_SYNC_ENEMY");
								}
								break;

							case TCP.TCP_CMD.SVR_UNIT_SYNC_ENEMY_EX:
								TransmitTypes.Unit		unit_exit_enemy;

								try
								{
									unit_exit_enemy = new Solnevo.TransmitTypes.Unit();
									unit_exit_enemy.Parse(cmd.GetData());
									unit_exit_enemy.ParseArtefacts(cmd.GetData());

									TransmitTypes.Unit		old_unit_enemy;
								
									old_unit_enemy = Shared.SH.Units[unit_exit_enemy.x, unit_exit_enemy.y];

									if (unit_exit_enemy.id_tbl_player == 0)  // Rebel
									{
										unit_exit_enemy.owner = "Rebel";
									}
									else
									{
										TransmitTypes.PlayerInfo		player;

										player = Shared.SH.Players.CheckPlayerInfo(unit_exit_enemy);
										if (null != player)
											unit_exit_enemy.owner = player.name;
									}
									// For an ally, fog is added at the new position, and the fog
									// of the unit found at the position in parameter 2 is taken
									// back. That unit itself stays in Units.
									if (unit_exit_enemy.relation==TransmitTypes.Relation.Ally)
									{
										Shared.SH.SetFog(unit_exit_enemy.x, unit_exit_enemy.y, unit_exit_enemy.rov, 1);
										TransmitTypes.Unit		hide_unit;
										hide_unit = Shared.SH.Units[cmd.GetPW(2, 1), cmd.GetPW(2, 2)];
										if (null != hide_unit)
										{
											Shared.SH.SetFog(cmd.GetPW(2, 1), cmd.GetPW(2, 2), hide_unit.rov, -1);
										}
										unit_exit_enemy.enemy = 0;
									}
									else
									{
										unit_exit_enemy.misc_0 &= 12;
										unit_exit_enemy.enemy = 1;
										unit_exit_enemy.turns_real = 0;
									}

									if (null != old_unit_enemy && old_unit_enemy.id==unit_exit_enemy.id)
									{
										old_unit_enemy.CopyFrom(unit_exit_enemy);
									}
									else
										Shared.SH.Units.Add(unit_exit_enemy);

									Shared.SH.Post(Shared.SH.State.Redraw);
								}
								catch
								{
									Shared.SH.Post(Shared.SH.State.DisconnectAsterik, "Error: TCP_CMD.SVR_UNIT_SYNC_ENEMY_EX");
								}
								break;

							case TCP.TCP_CMD.SVR_GOLD_SYNC:
								try
								{
									// Gold, Income and Upkeep each arrive as two 32-bit parameters
									// joined into the 8 bytes of a double. The first parameter
									// fills bytes 0 to 3 and the second bytes 4 to 7, both in
									// BitConverter's byte order for this machine.
									byte[]		bytes = new byte[8];
								
									Array.Copy(BitConverter.GetBytes(cmd.GetP(1)), 0, bytes, 0, 4);
									Array.Copy(BitConverter.GetBytes(cmd.GetP(2)), 0, bytes, 4, 4);
									Shared.SH.Gold = BitConverter.ToDouble(bytes, 0);

									Array.Copy(BitConverter.GetBytes(cmd.GetP(3)), 0, bytes, 0, 4);
									Array.Copy(BitConverter.GetBytes(cmd.GetP(4)), 0, bytes, 4, 4);
									Shared.SH.Income = BitConverter.ToDouble(bytes, 0);

									Array.Copy(BitConverter.GetBytes(cmd.GetP(5)), 0, bytes, 0, 4);
									Array.Copy(BitConverter.GetBytes(cmd.GetP(6)), 0, bytes, 4, 4);
									Shared.SH.Upkeep = BitConverter.ToDouble(bytes, 0);

									Shared.SH.Buildings = cmd.GetPW(7, 1);

									Shared.SH.Post(Shared.SH.State.GoldSync);

									// The first gold sync after a login triggers the
									// offline-message request, and the flag stops it from being
									// sent again.
									if (!first_after_users_end)
									{
										Shared.SH.tcp.Post(new TCP.CTCPCmd(TCP.TCP_CMD.CMD_GET_OFFLINE_MESSAGES));
										first_after_users_end = true;
									}
								}
								catch
								{
									Shared.SH.Post(Shared.SH.State.DisconnectAsterik, "Error: TCP_CMD.SVR_GOLD_SYNC");
								}
								break;

							case TCP.TCP_CMD.SVR_MOVE_UNIT:
								byte			error;
								ushort			x_src, y_src, x_dst, y_dst;
								TransmitTypes.Unit		move_unit;
								try
								{
									// error comes from GetPB(4, 2). Values above 0 other than 2
									// and 3 take the move branch, while 0, 2 and 3 take the stop
									// branch.
									error = cmd.GetPB(4, 2);
									x_src = cmd.GetPW(3, 1);
									y_src = cmd.GetPW(3, 2);
									x_dst = cmd.GetPW(2, 1);
									y_dst = cmd.GetPW(2, 2);
									// If no unit stands at the source, the move branch throws and
									// ends in the disconnect catch.
									move_unit = Shared.SH.Units[x_src, y_src];
									if (error>0 && 3!=error && 2!=error)
									{
										// turns_real is reduced by GetPB(4, 1). A selection on the
										// source square follows the unit, and the view centers on
										// the destination.
										move_unit.turns_real -= cmd.GetPB(4, 1);

										if (Shared.SH.SEL_X == x_src && Shared.SH.SEL_Y == y_src)
										{
											Shared.SH.SEL_X = x_dst;
											Shared.SH.SEL_Y = y_dst;
											Shared.SH.CenterTo(x_dst, y_dst);
										}
										
										// The copy, the move and the map request run inside lock
										// on Shared.SH.L, the same object the castle lookups below
										// lock on.
										lock (Shared.SH.L)
										{
											Shared.SH.Units.CopyPaste(x_src, y_src,	x_dst, y_dst);
											Shared.SH.Units.MoveUnit(x_dst, y_dst);

											Shared.SH.SendMapRequest(Shared.SH.MapRequest(x_dst, y_dst));
										}
									}
									else
									{
										TransmitTypes.Unit		hereunit;
										hereunit = Shared.SH.Units[x_src, y_src];
										// Only the player's own unit is touched: moving and path
										// are cleared. If the destination is selected, FindPath is
										// called with the same start and end.
										if (null != hereunit && hereunit.id_tbl_player==Shared.SH.UID)
										{
											lock (Shared.SH.L)
											{
										
												hereunit.moving = false;
												hereunit.path = null;
										
												if (Shared.SH.SEL_X==x_dst && Shared.SH.SEL_Y==y_dst)
													Shared.SH.Units.FindPath(x_dst, y_dst, x_dst, y_dst);
											}
										}
									}

									Shared.SH.Post(Shared.SH.State.Redraw);
								}
								catch
								{
									Shared.SH.Post(Shared.SH.State.DisconnectAsterik, "Error: TCP_CMD.SVR_MOVE_UNIT");
								}
								break;

							case TCP.TCP_CMD.SVR_COMBAT_RESULT:
								try
								{
									Shared.MessageType			type = Shared.MessageType.MSG_NONE;
									string						text;
									string						msg_1, msg_2;
									TransmitTypes.Unit	unit_dst, unit_src;
									TransmitTypes.Unit	tmp_unit_dst, tmp_unit_src;
									
									unit_dst = Shared.SH.Units[cmd.GetPW(2, 1), cmd.GetPW(2, 2)];
									unit_src = Shared.SH.Units[cmd.GetPW(3, 1), cmd.GetPW(3, 2)];
									// Clones are taken before any change so the test-combat option
									// can restore both units. A missing defender makes Clone throw
									// into the catch.
									tmp_unit_dst = (TransmitTypes.Unit)(unit_dst.Clone());
									bool						src_known = null != unit_src;

									// An unknown attacker is replaced by a placeholder UNIT_BOMB
									// at the sent position with owner "unknown". It is never added
									// to Units.
									if (null == unit_src)
									{
										unit_src = new TransmitTypes.Unit();
										unit_src.x = cmd.GetPW(3, 1);
										unit_src.y = cmd.GetPW(3, 2);
										unit_src.type = TransmitTypes.Unit.Type.UNIT_BOMB;
										unit_src.owner = "unknown";
									}
									tmp_unit_src = (TransmitTypes.Unit)(unit_src.Clone());

									// Non-empty data carries the attacker's name, so the text is
									// written from the defender's side, e.g. "Name's ... attacks
									// your ...". Empty data means the local player attacked, and
									// the defender's owner is named.
									if (cmd.DataLength > 0)
									{
										msg_1 = Encoding.Default.GetString(cmd.GetData(), 0, cmd.DataLength).Trim('\0') + "'s ";
										msg_2 = "your ";
									}
									else
									{
										msg_1 = "Your ";
										msg_2 = unit_dst.owner + "'s ";
									}

									// A defender owned by the player gives MSG_COMBAT_ATTACK and
									// an attacker owned by the player gives
									// MSG_COMBAT_ENEMY_ATTACK; the attacker's case wins when both
									// apply, and otherwise the type stays MSG_NONE.
									if (unit_dst.id_tbl_player == Shared.SH.UID)
									{
										unit_dst.turns_real = cmd.GetPB(4, 1);
										type = Shared.MessageType.MSG_COMBAT_ATTACK;
									}
									if (unit_src.id_tbl_player == Shared.SH.UID)
									{
										unit_src.turns_real = cmd.GetPB(4, 2);
										type = Shared.MessageType.MSG_COMBAT_ENEMY_ATTACK;
									}
									// GetPB(1, 1) and GetPB(1, 2) are the remaining hp_real of the
									// defender and the attacker. A 0 removes that unit, first
									// taking back its fog if the player owns it, and credits the
									// other unit with kills from parameter 5.
									if (cmd.GetPB(1, 1) > 0)
									{
										unit_dst.hp_real = cmd.GetPB(1, 1);
									}
									else
									{
										if (unit_dst.id_tbl_player == Shared.SH.UID)
											Shared.SH.SetFog(unit_dst.x, unit_dst.y, unit_dst.rov, -1);
										Shared.SH.Units.Remove(unit_dst);

										unit_src.kills = cmd.GetPB(5, 2);
									}

									if (cmd.GetPB(1, 2) > 0)
									{
										unit_src.hp_real = cmd.GetPB(1, 2);
									}
									else
									{
										if (unit_src.id_tbl_player == Shared.SH.UID)
											Shared.SH.SetFog(unit_src.x, unit_src.y, unit_src.rov, -1);
										Shared.SH.Units.Remove(unit_src);
										unit_dst.kills = cmd.GetPB(5, 1);
									}

									// Survival of each side picks one of four texts. When both
									// survive, GetPB(1, 4) is reported as men killed and GetPB(1,
									// 3) as men lost.
									if (cmd.GetPB(1, 1) > 0)
									{
										// check who is dead!
										if (cmd.GetPB(1, 2) > 0)
										{
											text = msg_1 + Shared.SH.GetUnitString(cmd.GetPB(4, 3)) +
												" attacks " + msg_2 + Shared.SH.GetUnitString(cmd.GetPB(4, 4)) +
												" killing " + cmd.GetPB(1, 4).ToString() + "men, losing " +
												cmd.GetPB(1, 3).ToString() + " men.";
										}
										else
										{
											text = msg_1 + Shared.SH.GetUnitString(cmd.GetPB(4, 3)) +
												" attacks " + msg_2 + Shared.SH.GetUnitString(cmd.GetPB(4, 4)) +
												" completely destroying defending troops! Attacker lost " +
												cmd.GetPB(1, 3).ToString() + " men.";
										}
									}
									else
									{
										if (cmd.GetPB(1, 2) > 0)
										{
											text = msg_1 + Shared.SH.GetUnitString(cmd.GetPB(4, 3)) +
												" attacks " + msg_2 + Shared.SH.GetUnitString(cmd.GetPB(4, 4)) +
												" and was completely destroyed while defending unit lost " +
												cmd.GetPB(1, 4).ToString() + " men.";
										}
										else
										{
											text = msg_1 + Shared.SH.GetUnitString(cmd.GetPB(4, 3)) +
												" attacks " + msg_2 + Shared.SH.GetUnitString(cmd.GetPB(4, 4)) +
												" and both troops were destroyed in battle.";
										}
									}

									// When the test-combat menu item is checked and the player
									// owns the defender, the text gets a "TC: " prefix and both
									// clones are copied back. Removed units are added again, the
									// attacker only if it was a real unit.
									if (Shared.ShGui.pDrawFrm.mu_test_combat.Checked && unit_dst.id_tbl_player==Shared.SH.UID)
									{
										text = "TC: " + text;
										unit_dst.CopyFrom(tmp_unit_dst);
										unit_src.CopyFrom(tmp_unit_src);
										if (cmd.GetPB(1, 1) == 0)
										{
											Shared.SH.SetFog(unit_dst.x, unit_dst.y, unit_dst.rov, 1);
											Shared.SH.Units.Add(unit_dst);
										}
										if (cmd.GetPB(1, 2) == 0 && src_known)
											Shared.SH.Units.Add(unit_src);
									}

									// Losses appear as floating "-n" texts: GetPB(1, 3) at the
									// defender's square, only when above 0, and GetPB(1, 4) at the
									// attacker's square.
									if (cmd.GetPB(1, 3) > 0)
									{
										Shared.ShGui.TextHolder.Add("-"+cmd.GetPB(1, 3).ToString(), unit_dst.x, unit_dst.y);
									}
									Shared.ShGui.TextHolder.Add("-"+cmd.GetPB(1, 4).ToString(), unit_src.x, unit_src.y);

									// The report points at the defender's square, and its flag is
									// whether the player owns the attacker.
									Shared.SH.Output(type, text,
										System.DateTime.Now, 
										unit_dst.x, unit_dst.y, 0, 
										unit_src.id_tbl_player==Shared.SH.UID, true);

									// A GetPB(5, 2) of 1 picks a hit sound by the defender's type;
									// any other value plays btl.wav.
									if (cmd.GetPB(5, 2)==1)
									{
										switch(unit_dst.type)
										{
											case TransmitTypes.Unit.Type.UNIT_CATAPULT:
												Solnevo.Shared.SH.PlaySound("catapult_hit.wav");
												break;

											case TransmitTypes.Unit.Type.UNIT_ASSASIN:
											case TransmitTypes.Unit.Type.UNIT_SAPPER:
												Solnevo.Shared.SH.PlaySound("missile_hit_small.wav");
												break;

											default:
												Solnevo.Shared.SH.PlaySound("missile_hit.wav");
												break;
										}
									}
									else
									{
										Solnevo.Shared.SH.PlaySound("btl.wav");
									}
								}
								catch
								{
									Shared.SH.Post(Shared.SH.State.DisconnectAsterik, "Error: TCP_CMD.SVR_COMBAT_RESULT");
								}
								break;

							case TCP.TCP_CMD.SVR_TICK_REQUEST:
								Shared.SH.Output(Shared.MessageType.MSG_COMBAT_ATTACK, "Tick will be in " + cmd.GetPB(1, 1).ToString() + " minutes.",
									System.DateTime.Now, 0, 0, 0, true, false);
								break;

							case TCP.TCP_CMD.SVR_VACATION:
								Shared.SH.Output(Shared.MessageType.MSG_COMBAT_ATTACK, "Your have " + cmd.GetPW(1, 1).ToString() + " days for vacation.",
									System.DateTime.Now, 0, 0, 0, true, false);
								break;

							case TCP.TCP_CMD.SVR_UNIT_TICKS:
								TransmitTypes.Unit		tick_unit;
								tick_unit = Shared.SH.Units[cmd.GetPW(1, 1), cmd.GetPW(1, 2)];
								// Nothing is shown when no unit stands at the given position.
								if (null==tick_unit)
									break;

								ushort		hours, minutes;
								// The minute count in GetPW(2, 1) is split into hours and minutes:
								// for example, 135 gives 2h:15m.
								hours	= (ushort)(cmd.GetPW(2, 1) / 60);
								minutes	= (ushort)(cmd.GetPW(2, 1) - hours*60);

								Shared.SH.Output(Shared.MessageType.MSG_COMBAT_ATTACK,
									"Your " + Shared.SH.GetUnitString((byte)(tick_unit.type)) +
									" will be ready to move again in " +
									hours.ToString() + "h:" +
									minutes.ToString() + "m.",
									System.DateTime.Now, cmd.GetPW(1, 1), cmd.GetPW(1, 2), 0, true, false);
								break;

							case TCP.TCP_CMD.SVR_NEAREST_TICK_REQUEST:
								ushort			hours_nearest = 0;
								ushort			minutes_nearest = 0;
								ushort			x_nearest, y_nearest;

								x_nearest = cmd.GetPW(1, 1);
								y_nearest = cmd.GetPW(1, 2);
								TransmitTypes.Unit	nearest_unit = Shared.SH.Units[x_nearest, y_nearest];
								
								// Only a positive wait centers the view on the unit's square; a
								// wait of 0 reports 0h:0m without moving the view.
								if (cmd.GetPW(2, 1) > 0)
								{
									hours_nearest	= (ushort)(cmd.GetPW(2, 1) / 60);
									minutes_nearest	= (ushort)(cmd.GetPW(2, 1) - hours_nearest*60);
									Shared.SH.CenterTo(x_nearest, y_nearest);
								}

								Shared.SH.Output(Shared.MessageType.MSG_COMBAT_ATTACK,
									"Nearest turn will be avaible in " +
									hours_nearest.ToString() + "h:" +
									minutes_nearest.ToString() + "m.",
									System.DateTime.Now, x_nearest, y_nearest, 0, true, false);
								break;

							case TCP.TCP_CMD.SVR_SABOTAGE:
								try
								{
									// A positive GetPW(1, 1) selects the reports tied to the
									// position in parameter 1. In that case GetPB(2, 1) above 0
									// means the player's sabotage succeeded; otherwise the
									// player's unit there was hit and its fog is taken back.
									if (cmd.GetPW(1, 1) > 0)
									{
										if (cmd.GetPB(2, 1) > 0)
										{
											Shared.SH.Output(Shared.MessageType.MSG_COMBAT_ATTACK, "You successfully made sabotage on enemy unit.", System.DateTime.Now,
												cmd.GetPW(1, 1), cmd.GetPW(1, 2), 0, true, true);
										}
										else
										{
											Shared.SH.Output(Shared.MessageType.MSG_COMBAT_ENEMY_ATTACK, "Your unit was sabotaged!!!", System.DateTime.Now, cmd.GetPW(1, 1), cmd.GetPW(1, 2), 0, true, true);
											// If no unit stands at that position, the next line
											// throws into the catch.
											TransmitTypes.Unit		um = Shared.SH.Units[cmd.GetPW(1, 1), cmd.GetPW(1, 2)];
											if (um.id_tbl_player == Shared.SH.UID)
												Shared.SH.SetFog(cmd.GetPW(1, 1), cmd.GetPW(1, 2), um.rov, -1);
										}
									}
									else
									{
										Shared.SH.Output(Shared.MessageType.MSG_NOTICE, "Your attempt to sabotage enemy unit failed.", System.DateTime.Now, 0, 0, 0, true, true);
									}
									
									Shared.SH.Post(Shared.SH.State.Redraw);
								}
								catch
								{
									Shared.SH.Post(Shared.SH.State.DisconnectAsterik, "Error: TCP_CMD.SVR_SABOTAGE");
								}
								break;

							case TCP.TCP_CMD.SVR_BUILD_REQUEST_START:
								// Starts a new build menu: the slot count is reset and the
								// selected unit type is set to -1.
								Shared.SH.BuildInfoCount=0;
								Shared.ShGui.pBuildFrm.UnitType = -1;
								break;

							case TCP.TCP_CMD.SVR_BUILD_REQUEST:
								// Only slots 0 to 15 are filled; entries beyond that are dropped.
								if (Shared.SH.BuildInfoCount < 0 || Shared.SH.BuildInfoCount >= 16)
									break;
								Shared.ShGui.BuildInfo[Shared.SH.BuildInfoCount].UnitTurns	= cmd.GetPW(1, 1);
								Shared.ShGui.BuildInfo[Shared.SH.BuildInfoCount].UnitCost	= cmd.GetPW(1, 2);
								Shared.ShGui.BuildInfo[Shared.SH.BuildInfoCount].UnitType	= cmd.GetPB(2, 1);
								Shared.ShGui.BuildInfo[Shared.SH.BuildInfoCount].Enabled	= false;
								Shared.ShGui.BuildInfo[Shared.SH.BuildInfoCount].Enabled	= true;
								Shared.SH.BuildInfoCount++;
								break;

							case TCP.TCP_CMD.SVR_BUILD_REQUEST_END:
								// Slots not filled in this round are disabled before the menu is
								// shown: for example, 5 entries leave slots 5 to 15 off.
								for (int i=Shared.SH.BuildInfoCount; i<16; i++)
									Shared.ShGui.BuildInfo[i].Enabled = false;

								Shared.SH.Post(Shared.SH.State.BuildMenu);
								break;

							case TCP.TCP_CMD.SVR_NOTICE:
								uint			time_t_1, time_t_2;

								// Two timestamps are sent: MSG_MESSAGE uses GetP(4) and every
								// other type uses GetP(1). If both are 0 the current time is used;
								// otherwise the converted time is passed through ToLocalTime.
								time_t_1 = cmd.GetP(1);
								time_t_2 = cmd.GetP(4);
								Shared.MessageType	message_type = (Shared.MessageType)cmd.GetPW(2, 1);
								bool						alert = true;
								System.DateTime				dt;
								if (0 < time_t_1 || 0 < time_t_2)
								{
									dt = message_type!=Shared.MessageType.MSG_MESSAGE ?
										Shared.SH.Time_T2DateTime(time_t_1) :
										Shared.SH.Time_T2DateTime(time_t_2);
									dt = dt.ToLocalTime();
								}
								else
								{
									dt = System.DateTime.Now;
								}

								string			notice, shown;

								notice = Encoding.Default.GetString(cmd.GetData(), 0, cmd.DataLength).Trim('\0');
								shown = notice;

								// The end-of-backlog notice is shown without an alert and enables
								// sounds for later messages. It reminds a player whose name starts
								// with "Player" to change it, and posts ClientStarts.
								if (-1 != notice.IndexOf("messages ended."))
								{
									alert = false;
									first_after_msgs_end = true;
									if (0 == Shared.SH.PlayerName.IndexOf("Player"))
										Shared.SH.Output(Shared.MessageType.MSG_NOTICE, "You need to change your nickname! Please use \"Options->Your personal data\" menu to identify yourself.", System.DateTime.Now, 0, 0, 0, true, false);
									Shared.SH.Post(Shared.SH.State.ClientStarts);
								}

								// A notice carrying a tag is shown without that tag and as
								// MSG_NOTICE.
								if (-1 != notice.IndexOf("<"))	// tags: <SOLNEVO> ; <Random Event>
								{
									if (-1 != notice.IndexOf("<SOLNEVO>"))
									{
										shown = notice.Replace("<SOLNEVO>", "").Trim(' ');
										message_type = Shared.MessageType.MSG_NOTICE;
									}

									if (-1 != notice.IndexOf("<Random Event>"))
									{
										shown = notice.Replace("<Random Event>", "").Trim(' ');
										message_type = Shared.MessageType.MSG_NOTICE;
									}
								}

								// Messages pass GetP(3) where other types pass 0, and leave the
								// position 0. Other types point to the position in parameter 3.
								if (message_type != Shared.MessageType.MSG_MESSAGE)
									Shared.SH.Output(message_type, shown, dt, cmd.GetPW(3, 1), cmd.GetPW(3, 2), 0, true, alert);
								else
									Shared.SH.Output(message_type, shown, dt, 0, 0, cmd.GetP(3), true, alert);

								// Notices that arrive before the end of the backlog stay silent.
								if (!first_after_msgs_end)
									break;

								Shared.SH.PlaySound("ringout.wav");

								break;

							case TCP.TCP_CMD.SVR_POINTED_NOTICE:
								// A positive GetPB(3, 1) shows the text as a notice, otherwise as
								// a message, pointed at the position in parameter 2. The sound
								// plays only after the backlog has ended.
								Shared.MessageType	mt = cmd.GetPB(3, 1)>0 ? Shared.MessageType.MSG_NOTICE : Shared.MessageType.MSG_MESSAGE;
								Shared.SH.Output(mt, Encoding.Default.GetString(cmd.GetData(), 0, cmd.DataLength).Trim('\0'), System.DateTime.Now, cmd.GetPW(2, 1), cmd.GetPW(2, 2), 0, true, true);

								if (!first_after_msgs_end)
									break;

								Shared.SH.PlaySound("ringout.wav");

								break;

							case TCP.TCP_CMD.SVR_CASTLE_INFO:
								try
								{
									TransmitTypes.Castle		vcastle = null; // virtual castle
									ushort							x, y;

									x = cmd.GetPW(2, 1);
									y = cmd.GetPW(2, 2);
									lock (Shared.SH.L)
									{
										vcastle = Shared.SH.Castles[cmd.GetPW(2, 1), cmd.GetPW(2, 2)];
									}
									// The full castle is requested with CMD_CASTLE when none is
									// stored at that position or its timestamp differs from
									// GetPB(3, 1).
									if (null == vcastle || (null != vcastle && vcastle.timestamp!=cmd.GetPB(3,1)))
									{
										TCP.CTCPCmd		cc = new TCP.CTCPCmd(TCP.TCP_CMD.CMD_CASTLE);
										cc.SetPW(1, 1, x);
										cc.SetPW(1, 2, y);
										Shared.SH.tcp.Post(cc);
									}
								}
								catch
								{
									Shared.SH.Post(Shared.SH.State.DisconnectAsterik, "Error: SVR_CASTLE_INFO");
								}
								break;

							case TCP.TCP_CMD.SVR_PRIVATE_MESSAGE:
								try
								{
									// Only a GetPB(4, 1) of 1 is handled. A time of 0 means now,
									// and unlike SVR_NOTICE the converted time is not passed
									// through ToLocalTime.
									if (1 == cmd.GetPB(4, 1))
									{
										uint				time_t = cmd.GetP(3);
										Shared.MessageType	private_type = Shared.MessageType.MSG_MESSAGE;
										System.DateTime		datetime;

										if (0 == time_t)
											datetime = System.DateTime.Now;
										else
											datetime = Shared.SH.Time_T2DateTime(time_t);

										string				private_msg;
										private_msg = Encoding.Default.GetString(cmd.GetData(), 0, cmd.DataLength);

										string				message = private_msg.Trim('\0');
										// A tagged private message loses its tag and is shown as a
										// notice; it is posted as PrivateMessage either way.
										if (-1 != message.IndexOf("<SOLNEVO>"))
										{
											message = message.Replace("<SOLNEVO>", " ").Trim();

											private_type = Shared.MessageType.MSG_NOTICE;
										}

										Shared.SH.Post(Shared.SH.State.PrivateMessage, message);
										Shared.SH.Output(private_type, message, datetime,
											0, 0, cmd.GetP(1), true, true);
										if (first_after_msgs_end) // play only new msgs
											Shared.SH.PlaySound("ringout.wav");
									}
								}
								catch
								{
									Shared.SH.Post(Shared.SH.State.DisconnectAsterik, "Error: SVR_PRIVATE_MESSAGE");
								}
								break;

							case TCP.TCP_CMD.SVR_CASTLE:
								try
								{
									TransmitTypes.Castle			new_castle;

									new_castle = new Solnevo.TransmitTypes.Castle();
									new_castle.Parse(cmd.GetData());
									// CheckPlayerInfo is called for the owner with 0 as its second
									// value.
									Shared.SH.Players.CheckPlayerInfo(new_castle.id_tbl_players, 0);

									TransmitTypes.Castle			old_castle;

									lock (Shared.SH.L)
									{
										old_castle = Shared.SH.Castles[new_castle.x, new_castle.y];
									}
									// Fog follows ownership. A castle lost by the player gives its
									// fog back, and one gained or still held adds it. Type 5
									// passes 1 to SetFog and every other type passes 0.
									if (null!=old_castle && old_castle.id_tbl_players!=new_castle.id_tbl_players)
									{
										if (new_castle.id_tbl_players!=Shared.SH.UID)
										{
											// list has changed, castle destroyed
											if (old_castle.id_tbl_players==Shared.SH.UID)
												Shared.SH.SetFog(new_castle.x, new_castle.y, (ushort)((new_castle.type==5) ? 1 : 0), -1);
										}
										else
											Shared.SH.SetFog(new_castle.x, new_castle.y, (ushort)((new_castle.type==5) ? 1 : 0), 1);
									}
									else if (new_castle.id_tbl_players==Shared.SH.UID)
									{
										Shared.SH.SetFog(new_castle.x, new_castle.y, (ushort)((new_castle.type==5) ? 1 : 0), 1);
									}

									// The new castle replaces the stored one, and its name is
									// posted together with its position.
									Shared.SH.Castles[new_castle.x, new_castle.y] = new_castle;
									Shared.SH.Post(Shared.SH.State.CastleName, new_castle.name, 
										new_castle.x, new_castle.y);
									Shared.SH.Post(Shared.SH.State.Redraw);
								}
								catch
								{
									Shared.SH.Post(Shared.SH.State.DisconnectAsterik, "Error: SVR_CASTLE");
								}
								break;

							case TCP.TCP_CMD.SVR_MDFS_SYNC:
								try
								{
									TransmitTypes.Artefact	art = new Solnevo.TransmitTypes.Artefact();
									// Records are art.Size bytes each, rounded down; artefacts at
									// positions with no unit are dropped.
									int							count = cmd.DataLength / art.Size;
									for (int i=0; i<count; i++)
									{
										art = new Solnevo.TransmitTypes.Artefact();
										art.Parse(cmd.GetDataChunk(i, art.Size));
										TransmitTypes.Unit		unit = Shared.SH.Units[art.x, art.y];
										if (null != unit)
											unit.AddArtefact(art);
									}
								}
								catch
								{
									Shared.SH.Post(Shared.SH.State.DisconnectAsterik, "Error: SVR_MDFS_SYNC");
								}
								break;

							case TCP.TCP_CMD.SVR_ARTF_SYNC:
								try
								{
									ushort		x_, y_;
									x_ = cmd.GetPW(2, 1);
									y_ = cmd.GetPW(2, 2);
									// The position is cleared before the count check, so a GetP(1)
									// of 0 leaves it empty.
									Shared.SH.GA.Clear(x_, y_);
									if (0 < cmd.GetP(1))
									{
										TransmitTypes.Artefact		art;
										art = new Solnevo.TransmitTypes.Artefact();
										int count = cmd.DataLength / art.Size;
										for (int i=0; i<count; i++)
										{
											art = new Solnevo.TransmitTypes.Artefact();
											art.Parse(cmd.GetDataChunk(i, art.Size));
											Shared.SH.GA.Add(art);
										}
									}
								}
								catch
								{
									Shared.SH.Post(Shared.SH.State.DisconnectAsterik, "Error: SVR_ARTF_SYNC");
								}
								break;

							case TCP.TCP_CMD.SVR_PLAYERS_SYNC:
								try
								{
									System.Collections.Queue	queue = new System.Collections.Queue();
									uint						id, time_t;
									// The data is read as 32-bit values in pairs of id and value.
									// count counts values, so the loop steps by 2: 16 bytes give
									// count 4 and pairs at values 0 and 2. Only the low 8 bits of
									// the second value reach CheckPlayerInfo.
									uint						count = (uint)cmd.DataLength / 4;

									for (int i=0; i<count; i+=2)
									{
										id = BitConverter.ToUInt32(cmd.GetDataChunk(i, 4), 0);
										time_t = BitConverter.ToUInt32(cmd.GetDataChunk(i+1, 4), 0);
										Shared.SH.Players.CheckPlayerInfo(id, (byte)time_t);
									}
									
									// Stored players whose UID is absent from the pairs are
									// collected in queue and removed after the foreach, so the
									// list is not changed while it is being walked.
									foreach (TransmitTypes.PlayerInfo player in Shared.SH.Players.list)
									{
										bool req = false;
										for (int i=0; i<count; i+=2)
										{
											id = BitConverter.ToUInt32(cmd.GetDataChunk(i, 4), 0);
											if (id==player.UID)
											{
												req = true;
												break;
											}
										}
										if (false == req)
											queue.Enqueue(player);
									}

									foreach(TransmitTypes.PlayerInfo player in queue)
										Shared.SH.Players.Remove(player.UID);
								}
								catch
								{
									Shared.SH.Post(Shared.SH.State.DisconnectAsterik, "Error: SVR_PLAYERS_SYNC");
								}
								break;

							case TCP.TCP_CMD.SVR_CHANGE_OWNER_NAME:
								try
								{
									string				resp;
									resp = Encoding.Default.GetString(cmd.GetData(), 0, cmd.DataLength).Trim('\0');
									// A reply containing "Welcome" confirms the change:
									// PlayerNewName becomes PlayerName, and owner names in units
									// and castles are updated. The reply text is shown either way.
									if (-1 != resp.IndexOf("Welcome"))
									{
										Shared.SH.PlayerName = Shared.SH.PlayerNewName;
										Shared.SH.Units.ChangeOwnerName();
										Shared.SH.Castles.ChangeOwnerName();
										Shared.SH.Post(Shared.SH.State.Redraw);
									}
									Shared.SH.Output(Shared.MessageType.MSG_NOTICE, resp,
										System.DateTime.Now, 0, 0, 0, true, false);
								}
								catch
								{
									Shared.SH.Post(Shared.SH.State.DisconnectAsterik, "Error: SVR_CHANGE_OWNER_NAME");
								}
								break;
								
							
							case TCP.TCP_CMD.SVR_TICK_START:
								// Holds the loop in 500 ms steps while RState is Working.
								while(Shared.SH.RunState.Working == Shared.SH.RState)
									System.Threading.Thread.Sleep(500);
								break;

							case TCP.TCP_CMD.SVR_SET_VOTE:
								// The vote menu item mirrors GetPB(1, 1) == 1, and a notice states
								// the result.
								Shared.ShGui.pDrawFrm.mu_vote.Checked =
									(1==cmd.GetPB(1, 1)) ? true : false;
								if (Shared.ShGui.pDrawFrm.mu_vote.Checked)
								{
									Shared.SH.Output(Shared.MessageType.MSG_NOTICE, "You have voted for end of this party.", System.DateTime.Now, 0, 0, 0, true, false);
								}
								else
								{
									Shared.SH.Output(Shared.MessageType.MSG_NOTICE, "You call off your vote.", System.DateTime.Now, 0, 0, 0, true, false);
								}
								break;

							default:
								break;
						}
					}
					
					while (Shared.SH.tcp.Send());
				} 
				while(Shared.SH.Flags.NetworkRunning == Shared.SH.Flag);
			}

			// Reached after the loop ends, or directly when Connect or Authorize aborted the
			// session.
			Shared.SH.Post(Shared.SH.State.QuitNetwork);
		}

		/// <summary>
		/// Sends the login from the form fields and then the version command, both through the
		/// static cmd; it is called only when cmd is not a registration request.
		/// </summary>
		private static void		Authorize()
		{
			cmd.Cmd = TCP.TCP_CMD.CMD_AUTHORIZE;
			TransmitTypes.AuthorizeInfo	ai = new TransmitTypes.AuthorizeInfo();

			try
			{
				// The UIN typed on the login form must parse as a base-10 unsigned 32-bit number.
				// On failure the flag switches to NetworkToAbort so DoNetwork skips the receive
				// loop, and the error is posted as FakeDisconnectAsterik.
				ai.id			= System.Convert.ToUInt32(Shared.ShGui.pLoginFrm.textUIN.Text.Trim(), 10);
			}
			catch
			{
				Shared.SH.Flag = Shared.SH.Flags.NetworkToAbort;
				Shared.SH.Post(Shared.SH.State.FakeDisconnectAsterik, "Invalid UIN number!");
				return;
			}

			ai.sz_password	= Shared.ShGui.pLoginFrm.textPass.Text;
			ai.sz_id_ide	= Shared.SH.DeviceID;

			// The login data is sent first. cmd is then cleared and reused for CMD_VERSION with
			// the values 103 and 1.
			cmd.Attach(ai.ToData());
			Shared.SH.tcp.Send(cmd);
			// UIN is stored only after the authorization command has been sent.
			Shared.SH.UIN = ai.id;

			cmd.Clear();

			cmd.Cmd = TCP.TCP_CMD.CMD_VERSION;
			cmd.SetP(1, 103);
			cmd.SetPB(2, 1, 1);
			Shared.SH.tcp.Send(cmd);
		}
		
		
		private static void		Connect()
		{
			try
			{
				// Connects to the host typed on the login form at port 8887. Any exception aborts
				// the session in the same way as an invalid UIN.
				Shared.SH.tcp.Connect(Shared.ShGui.pLoginFrm.textIP.Text, 8887);
			}
			catch
			{
				Shared.SH.Flag = Shared.SH.Flags.NetworkToAbort;
				Shared.SH.Post(Shared.SH.State.FakeDisconnectAsterik, "Can't connect to:\n" + Shared.ShGui.pLoginFrm.textIP.Text);
			}
		}
	}
}
