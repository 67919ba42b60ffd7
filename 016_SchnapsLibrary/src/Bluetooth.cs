/*
 * Exchanges game moves with a remote device over two serial ports, one read and one written. Send
 * writes a four-letter command name plus a parameter as one byte per character and, for some
 * moves, keeps that text in lastCommand until the peer answers TxOK, so that Connect can repeat it
 * through ReSend. Incoming bytes reach inPort_DataReceived, are joined to any partial deal held in
 * pendingIn, and are split by CommandChecker into single commands. DataReceived applies each
 * command to the Game for the remote player and acknowledges each move with TxOK. The tableCleared
 * and drawed flags are set from both directions and decide whether Send lets Draw and Thrw go out.
 */
using System;
using System.Text;



namespace SchnapsLibrary
{
    public class Bluetooth
    {
        OpenNETCF.IO.Serial.Port inPort;
        OpenNETCF.IO.Serial.Port outPort;
        public event RemoteEvent Message;
        Game game;
        /// <summary>
        /// True when no tracked command is waiting for TxOK; Send refuses tracked moves other than
        /// Deal while it is false.
        /// </summary>
        bool cmdRecevied = true;
        /// <summary>
        /// Set false when the remote player throws, and true again after ClrT or a Deal; while
        /// false, Send refuses a leading Thrw and a Draw.
        /// </summary>
        bool tableCleared = true;
        /// <summary>
        /// While true, Send(Draw) reports success without transmitting; an incoming Thrw clears it.
        /// </summary>
        bool drawed = false;
        Player btPly;
        Player localPly;
        string lastCommand = "";
        /// <summary>
        /// The start of a deal that has not fully arrived yet; the next read is appended to it.
        /// </summary>
        string pendingIn = "";


        public Bluetooth(Game g)
        {
            game = g;
            GetPlayers();
        }

        internal bool InPortOpened
        {
            get {
                if (inPort != null)
                    return inPort.IsOpen;
                else
                    return false;
                }
        }

        internal bool OutPortOpened
        {
            get
            {
                if (outPort != null)
                    return outPort.IsOpen;
                else
                    return false;
            }
        }

        /// <summary>
        /// Binds Player2 as the remote player and Player1 as the local one, and resets every
        /// protocol flag, so calling it also drops any pending resend and any partial deal.
        /// </summary>
        internal void GetPlayers()
        {
            btPly = game.Player2;
            localPly = game.Player1;
            cmdRecevied = true;
            tableCleared = true;
            lastCommand = "";
            pendingIn = "";
            drawed = false;
        }

        /// <summary>
        /// Creates both port objects but opens only the input one; Connect opens the output port
        /// afterwards. The regex takes the first COM plus one to three digits plus a colon found
        /// anywhere in each setting, so a setting containing COM7: yields COM7:. If either setting
        /// has no match, Value is empty and no port is created.
        /// </summary>
        internal bool ReadPorts()
        {
            try
            {
                System.Text.RegularExpressions.Match portNumberIn = System.Text.RegularExpressions.Regex.Match(Config.InPort, @"COM\d{1,3}:");
                System.Text.RegularExpressions.Match portNumberOut = System.Text.RegularExpressions.Regex.Match(Config.OutPort, @"COM\d{1,3}:");

                if (portNumberIn.Value != "" && portNumberOut.Value != "")
                {
                    inPort = new OpenNETCF.IO.Serial.Port(portNumberIn.Value);
                    outPort = new OpenNETCF.IO.Serial.Port(portNumberOut.Value);

                    inPort.DataReceived += inPort_DataReceived;
                    inPort.Open();

                    return true;
                }
                else
                {
                    return false;
                }
            }
            catch (Exception)
            {
                return false;
            }
        }

        /// <summary>
        /// Always closes the existing ports first, so calling it again replaces the port objects.
        /// After the output port opens, any command still waiting for TxOK is sent again.
        /// </summary>
        internal bool Connect()
        {
            try
            {
                Disconnect();

                if (ReadPorts())
                {
                    outPort.Open();
                    ReSend();
                    return true;
                }
                else
                {
                    return false;
                }

            }
            catch (Exception)
            {
                Disconnect();
                return false;

            }
        }

        /// <summary>
        /// Closes and disposes only ports that are open. If closing the input port throws, the
        /// output port is not reached and false is returned.
        /// </summary>
        internal bool Disconnect()
        {
            try
            {
                if (inPort != null)
                    if (inPort.IsOpen)
                    {
                        inPort.Close();
                        inPort.Dispose();
                    }
                if (outPort != null)
                    if (outPort.IsOpen)
                    {
                        outPort.Close();
                        outPort.Dispose();
                    }
                return true;
            }
            catch (Exception)
            {
                return false;
            }
        }

        /// <summary>
        /// Order matters here: pendingIn is prefixed and then cleared before CommandChecker runs,
        /// because CommandChecker may store a new partial deal there, and clearing it afterwards
        /// would lose that deal.
        /// </summary>
        void inPort_DataReceived()
        {
            string cmdIn = "";
            try
            {
                cmdIn = pendingIn + byteArrayToString(inPort.Input);
                pendingIn = "";
                CommandChecker(cmdIn);
            }
            catch (Exception ex)
            {
                WriteToErrorLog(ex.Message + " " + cmdIn);
                Message("Error reveiving command!");
            }
        }

        /// <summary>
        /// The first four characters pick the case. Unknown headers are ignored, and text shorter
        /// than four characters throws in Substring and ends in the catch.
        /// </summary>
        void DataReceived(string cmd)
        {
            try
            {
                switch (cmd.Substring(0, 4))
                {
                    case "Deal":
                        tableCleared = true;
                        drawed = true;

                        // Characters 4 and 5 carry the sender's view of both global scores, the
                        // sender's own first (our remote player), then ours. The deal is applied
                        // only when both match, which keeps the two devices in step. Each score
                        // must be a single digit.
                        if (cmd.Substring(4,1) == btPly.GlobalPoints.ToString())
                            if (cmd.Substring(5, 1) == localPly.GlobalPoints.ToString()){
                                // Skips the header and the two score digits and keeps the next 142
                                // characters, so the incoming text needs at least 148 characters;
                                // BTDeal receives 146 characters in all.
                                cmd = "Deal" + cmd.Substring(6, 142);
                                game.BTDeal(cmd);
                                }
                            else
                                Message("Game is corrupted! Start new game!");
                        else
                            Message("Game is corrupted! Start new game!");
                        
                        // The acknowledgement and the local name are sent back whether or not the
                        // deal was applied.
                        Send(BTCommands.TxOK, "");
                        System.Threading.Thread.Sleep(500);
                        Send(BTCommands.Name, localPly.Name);
                       
                        break;

                    case "Thrw":
                        tableCleared = false;
                        drawed = false;
                       
                        // The last character is the slot index, so Thrw3 plays slot 3; a non-digit
                        // makes Convert.ToInt32 throw into the catch.
                        game.ThrowCard(btPly, Convert.ToInt32(cmd.Substring(cmd.Length - 1, 1)));
                        Send(BTCommands.TxOK, "");
                        
                        break;

                    case "Zv20":
                        game.Call20(btPly);
                        Send(BTCommands.TxOK, "");
                        
                        break;

                    case "Zv40":
                        game.Call40(btPly);
                        Send(BTCommands.TxOK, "");
                        
                        break;

                    case "Clos":
                        game.CloseStock(btPly);
                        Send(BTCommands.TxOK, "");
                        
                        break;

                    case "Rplc":
                        game.ReplaceTrump(btPly);
                        Send(BTCommands.TxOK, "");
                        
                        break;

                    case "Draw":
                        
                        drawed = true;
                        game.BTDraw();
                        Send(BTCommands.TxOK, "");
                        break;

                    case "ClrT":
                        tableCleared = true;
                        Send(BTCommands.TxOK, "");
                        break;
                    case "TxOK":
                        cmdRecevied = true;
                        lastCommand = "";
                        break;
                    case "Name":
                        // Everything after the header is the name, and no TxOK is returned for it.
                        // A name equal to the local one is replaced by a fixed label.
                        if (cmd.Substring(4,(cmd.Length-4)) != localPly.Name)
                            btPly.Name = cmd.Substring(4, (cmd.Length - 4));
                        else
                            btPly.Name = "Your opponent";
                        break;

                }
            }
            catch (Exception ex)
            {
                WriteToErrorLog(ex.Message + " " + cmd);
                Message("Error receiving command!");
            }
        }

        /// <summary>
        /// A Deal needs at least 148 characters. A shorter one is parked in pendingIn for the next
        /// read, exactly 148 goes straight to DataReceived, and any longer text is split there and
        /// the rest is checked again.
        /// </summary>
        void CommandChecker(string cmd)
        {
            try
            {
                if (cmd.StartsWith("Deal") && cmd.Length < 148)
                {
                    pendingIn = cmd;
                    return;
                }
                if (cmd.Length > 4)
                    if (cmd.StartsWith("Thrw") && cmd.Length > 5)
                    {
                        if (cmd.Length == 9)
                        {
                            DataReceived(cmd.Substring(0, 5));
                            CommandChecker(cmd.Substring(5, cmd.Length - 5));
                        }
                    }
                    else if (cmd.StartsWith("Deal") && cmd.Length > 148)
                    {
                        DataReceived(cmd.Substring(0, 148));
                        CommandChecker(cmd.Substring(148, cmd.Length - 148));
                    }
                    else if (!cmd.StartsWith("Name") && !cmd.StartsWith("Thrw") && !cmd.StartsWith("Deal") && cmd.Length > 4)
                    {
                        DataReceived(cmd.Substring(0, 4));
                        CommandChecker(cmd.Substring(4, cmd.Length - 4));
                    }
                    else
                        DataReceived(cmd);
                else
                    DataReceived(cmd);
            }
            catch (Exception ex)
            {
                WriteToErrorLog(ex.Message + " " + cmd);
                Message("Error while checking command!");
            }
        }






        #region ErrorLog
        void WriteToActivityLog(string type, string line)
        {

            try
            {
                System.IO.StreamWriter sw = new System.IO.StreamWriter(System.IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Activity.txt"), true, Encoding.Default);
                sw.AutoFlush = true;
                sw.WriteLine(type + line);
                sw.Close();
            }
            catch (Exception)
            {
            }
        }
        /// <summary>
        /// Appends one line to Errors.txt in the base directory and swallows any exception, so
        /// logging cannot throw out of the catch blocks that call it.
        /// </summary>
        void WriteToErrorLog(string line)
        {
            
            try
            {
                System.IO.StreamWriter sw = new System.IO.StreamWriter(System.IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Errors.txt"), true, Encoding.Default);
                sw.AutoFlush = true;
                sw.WriteLine(line);
                sw.Close();
            }
            catch (Exception)
            {
            }
        }
        #endregion

        /// <summary>
        /// Draw and Thrw are checked against the table flags but not tracked, and TxOK and Name
        /// pass unchecked. Every other command is recorded in lastCommand and marks cmdRecevied
        /// false until TxOK arrives.
        /// </summary>
        internal bool Send(BTCommands cmd, string param)
        {
            try
            {
                if (outPort != null)
                {
                    if (cmd == BTCommands.Draw)
                    {
                        if (drawed)
                            return true;
                        if (!tableCleared)
                        {
                            Message("Your opponent did not clear the table!");
                            return false;
                        }
                    }
                    else if (cmd == BTCommands.Thrw)
                    {
                        // An empty first card means this throw leads, which is refused until ClrT
                        // or a Deal has set tableCleared.
                        if (game.table.FirstCard.Path == "" && !tableCleared)
                        {
                            Message("Your opponent did not clear the table!");
                            return false;
                        }

                    }
                    else if (cmd != BTCommands.TxOK && cmd != BTCommands.Name)
                    {
                        // A Deal goes out even while a command is pending, and it then replaces
                        // that command as the tracked one.
                        if (cmdRecevied == false && cmd != BTCommands.Deal)
                        {
                            Message("Last move was not received by your opponent! Reconnect for resend!");
                            return false;
                        }
                        else
                        {
                            cmdRecevied = false;
                            lastCommand = (cmd.ToString() + param);
                            if (cmd == BTCommands.Deal)
                            {
                                tableCleared = true;
                                drawed = true;
                            }
                        }
                    }

                    // Convert.ToByte throws OverflowException for any character above 255, for
                    // example in a name; the catch then reports the failure.
                    outPort.Output = stringToByteArray((cmd.ToString() + param));
                    return true;
                }
                else
                {
                    return false;
                }

            }
            catch (Exception ex)
            {
                Message("Error transmiting your move! Reconnect and try again!");
                WriteToErrorLog(ex.Message + " " + cmd + " " + param);
                // A tracked move that failed was not applied here, so it is not pending either.
                if (lastCommand == cmd.ToString() + param)
                    cmdRecevied = true;
                // A command that was already pending keeps its lastCommand. For example, a failed
                // Thrw3 while Clos awaits TxOK leaves Clos to be resent.
                if (cmdRecevied)
                    lastCommand = "";

                return false;
            }
        }

        /// <summary>
        /// Repeats the tracked text as it was; cmdRecevied stays false until the peer's TxOK
        /// arrives.
        /// </summary>
        void ReSend()
        {
            try
            {
                if (lastCommand != "" && outPort != null)
                    outPort.Output = stringToByteArray(lastCommand);
            }
            catch (Exception ex)
            {
                WriteToErrorLog(ex.Message);
            }
        }

        private byte[] stringToByteArray(string str)
        {
            char[] chars = str.ToCharArray();
            byte[] converted = new byte[chars.Length];
            for (int i = 0; i < chars.Length; i++)
                converted[i] = Convert.ToByte(chars[i]);
            return converted;
        }
        private string byteArrayToString(byte[] b)
        {
            StringBuilder sb = new StringBuilder();
            // Zero bytes are dropped, and every other byte becomes the character with the same
            // code.
            foreach (byte x in b)
                if (x != 0)
                    sb.Append((char)x);
            return sb.ToString();
        }

        /// <summary>
        /// Each member name is exactly four letters and is sent as the header through ToString, and
        /// DataReceived matches those same letters, so renaming a member changes the wire format.
        /// </summary>
        internal enum BTCommands
        {
            Deal,
            Thrw,
            Zv20,
            Zv40,
            Clos,
            Rplc,
            Draw,
            ClrT,
            TxOK,
            Name
        }
    }
}
