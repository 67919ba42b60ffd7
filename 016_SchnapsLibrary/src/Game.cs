/*
 * Runs one two-player match: StartNewGame creates both players and, for the chosen Mode, a
 * Computer opponent or a Bluetooth link, and Deal or BTDeal then builds a fresh Stock, Trump and
 * Table for each hand. Moves go through ThrowCard, Call20/Call40, ReplaceTrump, CloseStock, Draw
 * and ClearTable. Each of these checks the shared flags handOver and gameOver, and most also check
 * who is playerOnTurn. After a move, Locker recomputes which cards in each hand may be played.
 * ThrowCard and the calls feed HasWinner, which scores a finished hand through ProclaimWinner and
 * then checks the match with HasGlobalWinner. In Bluetooth mode the local player's moves are sent
 * first and dropped if sending fails, while BTDeal and BTDraw apply a deal or draw without
 * sending.
 */
using System;
using System.Text;

namespace SchnapsLibrary
{
    public class Game
    {
        public event GameEventArgs NewGameStarted;
        public event GameEventArgs GameDealed;
        public event GameEvent StockClosed;
        public event GameEvent StockExhausted;
        public event GameEvent GameHandOver;
        public event GameEvent GameOver;
        public event GameEvent TableCleard;
        public event GameEventArgs CardDrawed;
        public event PlayerEventArgs CardsOpened;
        public event PlayerEventArgs TricksOpened;
        public event PlayerEventArgs Called20;
        public event PlayerEventArgs Called40;
        public event CardsEventArgs TricksPositionChanged;
        public event PlayerEvent TurnUpUsed;
        public event CardsEventArgs CardThrowed;
        public event RemoteEvent IncomingMessage;

        /// <summary>
        /// Both start true, so Deal refuses until StartNewGame clears gameOver; handOver true
        /// allows a new deal and makes most moves refuse.
        /// </summary>
        private bool     handOver = true, gameOver = true;

        /// <summary>
        /// playerWhoClosed is replaced by a fresh Player on each deal, so it matches neither p1 nor
        /// p2 until CloseStock records the closer; ProclaimWinner and HasWinner compare against it.
        /// </summary>
        private Player   playerOnTurn, playerStarts, playerWhoClosed, p1, p2;

        /// <summary>
        /// Initialised from Config and read again at the start of every new game.
        /// </summary>
        public Mode      GameMode = Config.GameMode;

        internal Spil    spil;
        internal Stock   stock;
        internal Trump   trump;
        internal Table   table;
        internal Computer computer;
        private  Bluetooth blue;

        #region P R O P E R T I E S
        public bool HandOver
        {
            get { return handOver; }
        }
        public Player PlayerStarts
        {
            get { return playerStarts; }
        }
        public Table TableG
        {
            get { return table; }
            set { table = value; }
        }
        public Trump TrumpG
        {
            get { return trump; }
            set { trump = value; }
        }
        public Stock StockG
        {
            get { return stock; }
            set { stock = value; }
        }
        internal Player PlayerWhoClosed
        {
            get { return playerWhoClosed; }
        }
        public Mode GMode
        {
            get { return GameMode; }
        }
        public Player Player1
        {
            get { return p1; }
            set { p1 = value; }
        }
        public Player Player2
        {
            get { return p2; }
            set { p2 = value; }
        }
        public Player PlayerOnTurn
        {
            get { return playerOnTurn; }
            set { playerOnTurn = value; }
        }
        /// <summary>
        /// Whichever of p1 and p2 is not on turn; if playerOnTurn is neither of them, p1 is
        /// returned.
        /// </summary>
        public Player PlayerOnHold
        {
            get
            {
                if (p1 == playerOnTurn)
                    return p2;
                else
                    return p1;
            }
        }
        public string StockVisibleCard
        {
            get { return stock.VisibleCard.Path; }
        }
        #endregion

        public void StartNewGame(bool GermanPack)
        {
            GameMode = Config.GameMode;
            // Leaving Bluetooth mode drops an existing link, so a later Bluetooth game opens its
            // ports again.
            if (GameMode != Mode.HvsHBT && blue != null)
            {
                blue.Disconnect();
                blue = null;
            }
            // Config.GermanSuit is a string flag; only the exact text "True" selects CardPathsG.
            if (Config.GermanSuit == "True")
                Config.CardPathsG();
            else
                Config.CardPathsF();

            // The stored card order is dropped when its first path starts with "F" under the
            // German setting, or with "G" otherwise. The next Deal then builds a new Spil from
            // Config.CardPaths instead of reusing LastCardOrder.
            if (spil != null && spil.LastCardOrder[0] != null)
                if ((Config.GermanSuit == "True" && spil.LastCardOrder[0].StartsWith("F")) || (Config.GermanSuit != "True" && spil.LastCardOrder[0].StartsWith("G")))
                    spil = null;

            // Players are recreated for each game, so nothing carries over from the previous
            // game's Player objects; their call and turn-up events are relayed to this class's own
            // events.
            p1 = new Player();
            p1.Name = Config.P1name;

            p2 = new Player();
            p2.Name = Config.P2name;
            
            p1.Called20 += new PlayerEventArgs(player_Called20);
            p2.Called20 += new PlayerEventArgs(player_Called20);

            p1.Called40 += new PlayerEventArgs(player_Called40);
            p2.Called40 += new PlayerEventArgs(player_Called40);

            p1.TurnUpUsed += new GameEvent(player_TurnUpUsed);
            p2.TurnUpUsed += new GameEvent(player_TurnUpUsed);


            // p1 is marked as the starter only because the first Deal swaps the starter, which
            // hands the first lead to p2.
            playerOnTurn = p1;
            playerStarts = p1;
            
            if (GameMode == Mode.HvsC)
                computer     = new Computer(this);
            else
                if (GameMode == Mode.HvsHBT)
                {
                    // An open link is reused and only asks for the players. Otherwise the ports
                    // are read; on failure the method returns before handOver and gameOver are set
                    // or NewGameStarted fires, so both flags stay as they were.
                    if (blue == null || !blue.OutPortOpened)
                    {
                        blue = new Bluetooth(this);

                        if (blue.ReadPorts())
                            blue.Message += new RemoteEvent(blue_Message);
                        else
                        {
                            blue = null;
                            IncomingMessage("Can't open ports! Check port numbers and make sure your BlueTooth module is switched on!");
                            return;
                        }
                    }
                    else
                        blue.GetPlayers();
                }

            // handOver true lets Deal run; in Bluetooth mode no deal happens here.
            handOver = true;
            gameOver = false;

            NewGameStarted(p1, p2);
            if (GameMode != Mode.HvsHBT) Deal();
        }

        /// <summary>
        /// Clears the UI-facing events except NewGameStarted, GameDealed and IncomingMessage, which
        /// keep their subscribers.
        /// </summary>
        public void ClearEventHandlers()
        {
            CardsOpened = null;
            TricksOpened = null;
            TricksPositionChanged = null;
            Called20 = null;
            Called40 = null;
            TurnUpUsed = null;
            TableCleard = null;
            StockClosed = null;
            CardDrawed = null;
            CardThrowed = null;
            StockExhausted = null;
            GameHandOver = null;
            GameOver = null;
        }

        /// <summary>
        /// Makes the same checks as ThrowCard, apart from the HvsH opened-hand rule, and changes
        /// nothing. While the stock is open, a card can only be played from a full hand of five,
        /// which means after drawing.
        /// </summary>
        public bool CanThrowCard(Player player, int card)
        {
            if (player.PlayersHand.CardCount == 5 || stock.Closed || stock.Exhausted)
                if (!handOver && player == playerOnTurn && player.PlayersHand[card].Locked == false && table.SecondCard.Path == "")
                    return true;
                else
                    return false;
            else
                return false;
        }
        public void ThrowCard(Player player, int card)
        {
            // While the stock is open the hand must hold five cards, so the draw after each trick
            // has to come first; in HvsH mode the hand must also have been opened with OpenCards.
            if (player.PlayersHand.CardCount == 5 || stock.Closed || stock.Exhausted)
                if (GameMode != Mode.HvsH || player.HandOpened)
                    if (!handOver && player == playerOnTurn && player.PlayersHand[card].Locked == false && table.SecondCard.Path == "")
                    {
                        // The local player's move goes to the remote side before it is applied
                        // here; a failed send leaves the game unchanged.
                        if (player == p1 && GameMode == Mode.HvsHBT)
                            if (!blue.Send(Bluetooth.BTCommands.Thrw, card.ToString()))
                                return;

                        // Leading a card passes the turn to the responder, and Locker then limits
                        // the responder's cards to legal replies.
                        if (table.FirstCard.Path == "")
                        {
                            table.FirstCard = player.Throw(card);
                            if (player == p1)
                                playerOnTurn = p2;
                            else
                                playerOnTurn = p1;
                            Locker();
                        }
                        else
                        {
                            // The reply completes the trick; ResolveTrickWinner gives it to one
                            // player and leaves that player on turn.
                            table.SecondCard = player.Throw(card);
                            ResolveTrickWinner();
                        }

                        // Resetting HandOpened means that in HvsH mode the next player must open
                        // their hand again before playing.
                        player.HandOpened = false;
                        CardThrowed(player, new Card[] { table.FirstCard, table.SecondCard });
                        HasWinner();
                        // When p1 leads against the computer, the computer answers at once through
                        // a recursive ThrowCard. When p1 answers, SecondCard is already set, so no
                        // reply follows.
                        if (table.SecondCard.Path == "" && player == p1 && GameMode == Mode.HvsC)
                            ThrowCard(p2, computer.ThorrowCard());
                    }
        }

        private void WriteToStateLog(string type, string line)
        {
            try
            {
                System.IO.StreamWriter sw = new System.IO.StreamWriter(System.IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "State.txt"), true, Encoding.Default);
                sw.AutoFlush = true;
                sw.WriteLine(type + line);
                sw.Close();
            }
            catch (Exception)
            { }
        }
        /// <summary>
        /// Runs with the responder on turn and the leader on hold. Same suit: the higher CardRank
        /// wins. Different suits: a led trump wins, otherwise a trump reply wins, otherwise the
        /// leader wins. The winner takes both cards and is left on turn, so the turn moves back to
        /// the leader when the leader wins. Example: the leader plays a non-trump and the responder
        /// a trump, so the responder takes the trick and keeps the turn.
        /// </summary>
        private void ResolveTrickWinner()
        {
            if (table.FirstCard.CardSuit == table.SecondCard.CardSuit)
                if (table.FirstCard.CardRank < table.SecondCard.CardRank)
                    playerOnTurn.PlayersTricks.Add(table.FirstCard, table.SecondCard);
                else
                {
                    PlayerOnHold.PlayersTricks.Add(table.FirstCard, table.SecondCard);
                    playerOnTurn = PlayerOnHold;
                }
            else
                if (table.FirstCard.CardSuit == trump.CardSuit)
                {
                    PlayerOnHold.PlayersTricks.Add(table.FirstCard, table.SecondCard);
                    playerOnTurn = PlayerOnHold;
                }
                else
                    if (table.SecondCard.CardSuit == trump.CardSuit)
                        playerOnTurn.PlayersTricks.Add(table.FirstCard, table.SecondCard);
                    else
                    {
                        PlayerOnHold.PlayersTricks.Add(table.FirstCard, table.SecondCard);
                        playerOnTurn = PlayerOnHold;
                    }
        }
        /// <summary>
        /// Sets Locked on every non-empty card of both hands. While the stock is open no following
        /// rule applies: the player on turn may play anything and the player on hold nothing. Once
        /// the stock is closed or exhausted, the responder must follow suit and beat the led card
        /// if able; without that suit, a non-trump lead must be trumped if possible.
        /// </summary>
        private void Locker()
        {
            if (!stock.Closed && !stock.Exhausted)
            {
                LockXtoY(0, 4, playerOnTurn, false);
                LockXtoY(0, 4, PlayerOnHold, true);
            }
            else
                if (handOver)
                {
                    // After the hand ends, neither player can play any card.
                    LockXtoY(0, 4, p1, true);
                    LockXtoY(0, 4, p2, true);
                }
                else
                    if (table.FirstCard.Path == "" || table.SecondCard.Path != "")
                    {
                        // When no card has been led yet, or the trick is complete, only the player
                        // on turn may play, without restriction.
                        LockXtoY(0, 4, PlayerOnHold, true);
                        LockXtoY(0, 4, playerOnTurn, false);
                    }
                    else
                    {
                        // Example: Herc is led. A hand holding a higher Herc may play only its
                        // higher Herc cards, and a hand holding only lower Herc cards may play any
                        // of them.
                        bool ImaSuit = DaLiImaSuit(playerOnTurn.PlayersHand, table.FirstCard.CardSuit);
                        bool ImaRS = DaLiImaRS(playerOnTurn.PlayersHand, table.FirstCard.CardRank, table.FirstCard.CardSuit);
                        if (ImaSuit == true)
                        {
                            for (int i = 0; i < 5; i++)
                                if (playerOnTurn.PlayersHand[i].Path != "")
                                    if ((ImaRS == true && playerOnTurn.PlayersHand[i].CardSuit == table.FirstCard.CardSuit &&
                                        playerOnTurn.PlayersHand[i].CardRank > table.FirstCard.CardRank) ||
                                        (ImaRS == false && playerOnTurn.PlayersHand[i].CardSuit == table.FirstCard.CardSuit))
                                        playerOnTurn.PlayersHand[i].Locked = false;
                                    else
                                        playerOnTurn.PlayersHand[i].Locked = true;
                        }
                        else
                            if (table.FirstCard.CardSuit == trump.CardSuit)
                                LockXtoY(0, 4, playerOnTurn, false);
                            else
                            {
                                // Reached only for a non-trump lead the responder cannot follow,
                                // because a trump lead in that case frees every card. Trumps are
                                // forced when the hand holds any; otherwise every card is free.
                                bool ImaTrump = DaLiImaSuit(playerOnTurn.PlayersHand, trump.CardSuit);
                                for (int i = 0; i < 5; i++)
                                    if (playerOnTurn.PlayersHand[i].Path != "")
                                        if ((ImaTrump == true && playerOnTurn.PlayersHand[i].CardSuit == trump.CardSuit) ||
                                           ImaTrump == false)
                                            playerOnTurn.PlayersHand[i].Locked = false;
                                        else
                                            playerOnTurn.PlayersHand[i].Locked = true;
                            }
                    }
        }
        /// <summary>
        /// The range includes y, so (0, 4) covers all five slots; empty slots are skipped.
        /// </summary>
        private void LockXtoY(int x, int y, Player p, bool Lock)
        {
            for (int i = x; i < y + 1; i++)
                if (p.PlayersHand[i].Path != "")
                    p.PlayersHand[i].Locked = Lock;
        }
        /// <summary>
        /// True if any non-empty card in the hand has the suit.
        /// </summary>
        internal bool DaLiImaSuit(Hand hand, Suit suit)
        {
            bool ima = false;
            for (int i = 0; i < 5; i++)
                if (hand[i].Path != "")
                    if (hand[i].CardSuit == suit)
                        ima = true;
            return ima;
        }
        /// <summary>
        /// True if any non-empty card of the suit outranks rank, meaning the led card can be beaten
        /// within its suit.
        /// </summary>
        internal bool DaLiImaRS(Hand hand, Rank rank, Suit suit)
        {
            bool ima = false;
            for (int i = 0; i < 5; i++)
                if (hand[i].Path != "")
                    if (hand[i].CardSuit == suit && hand[i].CardRank > rank)
                        ima = true;
            return ima;
        }

        /// <summary>
        /// Runs after every throw and call. A hand ends when a player reaches 66, or when the stock
        /// is closed or exhausted and the player on turn has no cards left, which happens once the
        /// last trick is taken.
        /// </summary>
        public void HasWinner()
        {
            if (playerOnTurn.PlayersTricks.TrickCount >= 66 || PlayerOnHold.PlayersTricks.TrickCount >= 66 ||							 // Some player has more than 65 points
                ((stock.Closed || stock.Exhausted) && playerOnTurn.PlayersHand.CardCount == 0))									// or stock is closed or exhausted and player has no more cards
            {
                if (playerOnTurn.PlayersTricks.TrickCount >= 66)																   // player on move has more than 65 points
                {
                    if (PlayerOnHold.PlayersTricks.TrickCount == PlayerOnHold.PlayersTricks.Zvanja)							       // if opponent stays 0 on him cancel zvanje
                        PlayerOnHold.PlayersTricks.TrickCount = 0;
                    ProclaimWinner(playerOnTurn, PlayerOnHold);
                }
                else
                    if (PlayerOnHold.PlayersTricks.TrickCount >= 66)										                       // opponent has more than 65 points
                    {
                        if (playerOnTurn.PlayersTricks.TrickCount == playerOnTurn.PlayersTricks.Zvanja) 				   // if opponent stays 0 on him cancel zvanje
                            playerOnTurn.PlayersTricks.TrickCount = 0;
                        ProclaimWinner(PlayerOnHold, playerOnTurn);
                    }
                    else
                        if (stock.Closed)
                        {
                            // With a closed stock and nobody at 66, the closer wins only with 66
                            // or more; otherwise the opponent wins.
                            if (playerWhoClosed.PlayersTricks.TrickCount >= 66)
                                ProclaimWinner(playerWhoClosed, playerWhoClosed == p1 ? p2 : p1);
                            else
                                ProclaimWinner(playerWhoClosed == p1 ? p2 : p1, playerWhoClosed);
                        }
                        else
                        {
                            // Exhausted stock: the player on turn won the last trick and gets 10
                            // more points, and a tie then goes to that player. Example: 58 + 10 =
                            // 68 beats 62, and 50 + 10 = 60 against 60 also wins.
                            playerOnTurn.PlayersTricks.TrickCount += 10;
                            if (playerOnTurn.PlayersTricks.TrickCount == PlayerOnHold.PlayersTricks.TrickCount)
                                ProclaimWinner(playerOnTurn, PlayerOnHold);
                            else if (playerOnTurn.PlayersTricks.TrickCount > PlayerOnHold.PlayersTricks.TrickCount)
                                ProclaimWinner(playerOnTurn, PlayerOnHold);
                            else
                                ProclaimWinner(PlayerOnHold, playerOnTurn);

                        }
                // Runs after any scored hand to see whether the match is over.
                HasGlobalWinner();
            }
        }
        /// <summary>
        /// Global points count down. The winner loses 3 when the loser has 0 points; 2 when the
        /// loser has 1 to 32, or was the closer; and 1 when the loser has 33 or more and the stock
        /// was not closed or the winner closed it. Example: a loser with 40 points after an
        /// exhausted stock costs the winner 1.
        /// </summary>
        private void ProclaimWinner(Player winner, Player looser)
        {
            if (looser.PlayersTricks.TrickCount == 0)
                winner.GlobalPoints -= 3;
            else
                if (looser.PlayersTricks.TrickCount > 0 &&
                   ((looser.PlayersTricks.TrickCount < 33 && looser != playerWhoClosed) || (looser == playerWhoClosed)))
                    winner.GlobalPoints -= 2;
                else
                    if (looser.PlayersTricks.TrickCount >= 33 && (stock.Closed == false || (winner == playerWhoClosed && stock.Closed)))
                        winner.GlobalPoints-= 1;


            // handOver true blocks further moves and lets Deal start the next hand.
            handOver = true;
            GameHandOver();
            IncomingMessage(winner.Name + " wins this hand!");
        }
        /// <summary>
        /// The first player whose GlobalPoints reach 0 or less wins the match; the player on turn
        /// is checked first.
        /// </summary>
        public void HasGlobalWinner()
        {
            if (playerOnTurn.GlobalPoints <= 0)
            {
                gameOver = true;
                GameOver();
                IncomingMessage(playerOnTurn.Name + " wins the game!!!");
            }
            else if (PlayerOnHold.GlobalPoints <= 0)
            {
                gameOver = true;
                GameOver();
                IncomingMessage(PlayerOnHold.Name + " wins the game!!!");
            }
        }
        private void ShowMessageBox(string message)
        {
            IncomingMessage(message);
        }

        /// <summary>
        /// Works only after StartNewGame has created the Bluetooth link; without it, the failure
        /// message is sent.
        /// </summary>
        public void Connect()
        {
            if (blue != null && blue.Connect())
                IncomingMessage("Connected successfully!");
            else
                IncomingMessage("Failed to connect! Check port numbers and try again.");
        }

        /// <summary>
        /// Starts the next hand. The starter alternates, and the new starter is also on turn. In
        /// Bluetooth mode the local side deals only when p1 started the last hand, which hands the
        /// new lead to p2; otherwise it only reports that the opponent deals.
        /// </summary>
        public void Deal()
        {
            if (!gameOver)
                if (handOver)
                {
                    if (GameMode == Mode.HvsHBT && playerStarts == p2)
                        IncomingMessage((p1.Name == p2.Name ? "Your opponent" : p2.Name) + " is on turn to deal cards!");
                    else
                    {
                        if (playerStarts == p1)
                        {
                            playerStarts = p2;
                            playerOnTurn = p2;
                        }
                        else
                        {
                            playerStarts = p1;
                            playerOnTurn = p1;
                        }

                        // Each hand gets a new Stock, Trump and Table, so their events are
                        // subscribed again here. Fresh Tricks and Hand objects clear both players'
                        // points and cards from the last hand.
                        stock = new Stock();
                        trump = new Trump();
                        table = new Table();
                        stock.StockClosed += new GameEvent(stock_StockClosed);
                        table.TableCleard += new GameEvent(table_TableCleard);
                        stock.StockExhausted += new GameEvent(stock_StockExhausted);
                        playerWhoClosed = null;
                        playerWhoClosed = new Player();
                        p1.PlayersTricks = new Tricks();
                        p1.PlayersHand = new Hand();
                        p2.PlayersTricks = new Tricks();
                        p2.PlayersHand = new Hand();

                        handOver = false;
                        // The first deal builds Spil from Config.CardPaths; later deals pass the
                        // previous LastCardOrder to Spil.
                        if (spil == null)
                            spil = new Spil(Config.CardPaths);
                        else
                            spil = new Spil(spil.LastCardOrder);

                        // The suit of the card that Spil.Deal returns becomes trump.
                        trump.CardSuit = spil.Deal(p1, p2, stock).CardSuit;

                        // Sends both global points (this side's first, as the receiver compares
                        // them), then both hands from the remote side's view, with p1 and p2
                        // swapped, and the stock, so the opponent builds the same deal; the
                        // name follows.
                        if (GameMode == Mode.HvsHBT)
                        {
                            if (!blue.Send(Bluetooth.BTCommands.Deal, p1.GlobalPoints.ToString() + p2.GlobalPoints.ToString() +
                                p2.BuildHandCards() + p1.BuildHandCards() + stock.BuildStockCards()))
                                return;
                            blue.Send(Bluetooth.BTCommands.Name, p1.Name);
                        }

                        // Frees the starter's cards for the first lead and locks the other hand.
                        Locker();
                        GameDealed(p1, p2);
                        // If the computer starts, it leads at once.
                        if (GameMode == Mode.HvsC)
                            if (playerStarts == p2)
                                ThrowCard(p2, computer.ThorrowCard());
                    }
                }
                else
                {
                    IncomingMessage("This hand is not over yet! Finish it first.");
                }
            else
            {
                IncomingMessage("This game is over! Start new game!");
            }
        }
        /// <summary>
        /// Applies a deal described by cards, without sending anything. p1 starts when both players
        /// have 7 global points or p2 started the last hand; otherwise p2 starts. Unlike Deal, it
        /// always builds Spil from Config.CardPaths.
        /// </summary>
        public void BTDeal(string cards)
        {
            if (!gameOver)
                if (handOver)
                {
                    if (p1.GlobalPoints == 7 && p2.GlobalPoints == 7 || playerStarts == p2)
                    {
                        playerStarts = p1;
                        playerOnTurn = p1;
                    }
                    else
                    {
                        playerStarts = p2;
                        playerOnTurn = p2;
                    }

                    stock = new Stock();
                    trump = new Trump();
                    table = new Table();
                    stock.StockClosed += new GameEvent(stock_StockClosed);
                    table.TableCleard += new GameEvent(table_TableCleard);
                    stock.StockExhausted += new GameEvent(stock_StockExhausted);
                    playerWhoClosed = null;
                    playerWhoClosed = new Player();
                    p1.PlayersTricks = new Tricks();
                    p1.PlayersHand = new Hand();
                    p2.PlayersTricks = new Tricks();
                    p2.PlayersHand = new Hand();

                    handOver = false;
                    spil = new Spil(Config.CardPaths);

                    trump.CardSuit = spil.BTdeal(p1, p2, stock, cards).CardSuit;
                    Locker();
                    GameDealed(p1, p2);
                    if (GameMode == Mode.HvsC)
                        if (playerStarts == p2)
                            ThrowCard(p2, computer.ThorrowCard());
                }
                else
                {
                    ShowMessageBox("This hand is not over yet! Finish it first.");
                }
            else
            {
                ShowMessageBox("This game is over! Start new game!");
            }
        }
        /// <summary>
        /// Only the player on turn can open a hand, and in HvsH mode this must happen before
        /// throwing or calling; opening also resets Position of that player's tricks to -1.
        /// </summary>
        public void OpenCards(Player p)
        {
            if (!gameOver)
                if (!handOver)
                    if (p == playerOnTurn)
                    {
                        p.HandOpened = true;
                        CardsOpened(playerOnTurn);
                        p.PlayersTricks.Position = -1;
                    }
        }
        /// <summary>
        /// While the tricks are not Opened, they are shown only to the player on turn whose
        /// TrickCount is above Zvanja: Position is set to -1 before NextTricks is read for
        /// TricksPositionChanged. Once they are Opened, the call acts as OpenCards.
        /// </summary>
        public void OpenTricks(Player p)
        {
            if (!gameOver)
                if (!handOver)
                    if (!p.PlayersTricks.Opened)
                    {
                        if (p == PlayerOnTurn)
                            if (p.PlayersTricks.TrickCount > p.PlayersTricks.Zvanja)
                            {
                                p.PlayersTricks.Position = -1;
                                TricksOpened(p);
                                TricksPositionChanged(p, p.PlayersTricks.NextTricks);
                            }
                    }
                    else
                        OpenCards(p);
        }
        /// <summary>
        /// Raises TricksPositionChanged only when both cards of the pair from NextTricks are
        /// non-null.
        /// </summary>
        public void NextTricks(Player p)
        {
            Card[] card = p.PlayersTricks.NextTricks;
            if (card[0] != null && card[1] != null)
                TricksPositionChanged(p, card);
        }
        /// <summary>
        /// Raises TricksPositionChanged only when both cards of the pair from PreviousTricks are
        /// non-null.
        /// </summary>
        public void PreviousTricks(Player p)
        {
            Card[] card = p.PlayersTricks.PreviousTricks;
            if (card[0] != null && card[1] != null)
                TricksPositionChanged(p, card);

        }
        /// <summary>
        /// A call is allowed only when Ima20 accepts it and the player is on turn, holds five cards
        /// and has not yet led. HasWinner follows because the call can lift the caller to 66.
        /// </summary>
        public void Call20(Player p)
        {
            if (!gameOver)
                if (!handOver)
                    if (p.Ima20(stock, trump) == true && p == playerOnTurn && p.PlayersHand.CardCount == 5 && table.FirstCard.Path == "")
                        if (GameMode != Mode.HvsH || p.HandOpened)
                        {
                            if (GameMode == Mode.HvsHBT && p == p1)
                                if (!blue.Send(Bluetooth.BTCommands.Zv20, ""))
                                    return;

                            p.Lock20(stock, trump, p.PlayersTricks);
                            HasWinner();
                        }
        }
        /// <summary>
        /// Same rules as Call20, using Ima40 and Lock40.
        /// </summary>
        public void Call40(Player p)
        {
            if (!gameOver)
                if (!handOver)
                    if (p.Ima40(stock, trump) == true && p == playerOnTurn && p.PlayersHand.CardCount == 5 && table.FirstCard.Path == "")
                        if (GameMode != Mode.HvsH || p.HandOpened)
                        {
                            if (GameMode == Mode.HvsHBT && p == p1)
                                if (!blue.Send(Bluetooth.BTCommands.Zv40, ""))
                                    return;

                            p.Lock40(stock, trump, p.PlayersTricks);
                            HasWinner();
                        }
        }
        /// <summary>
        /// Same preconditions as the calls, with TrumpTurnUp deciding eligibility; the score does
        /// not change, so HasWinner is not run.
        /// </summary>
        public void ReplaceTrump(Player p)
        {
            if (!gameOver)
                if (!handOver)
                    if (p.TrumpTurnUp(stock, trump) == true && p == playerOnTurn && p.PlayersHand.CardCount == 5 && table.FirstCard.Path == "")
                        if (GameMode != Mode.HvsH || p.HandOpened)
                        {
                            if (GameMode == Mode.HvsHBT && p == p1)
                                if (!blue.Send(Bluetooth.BTCommands.Rplc, ""))
                                    return;

                            p.UseTurnUp(stock, trump);
                        }
        }
        /// <summary>
        /// Acts only on a complete trick. In Bluetooth mode the clear is sent whichever player
        /// triggers it, unlike moves, which are sent only for p1. Locker runs while both cards are
        /// still on the table, which frees the trick winner to lead. Against the computer, if p2
        /// won the trick, it draws for both players and leads.
        /// </summary>
        public void ClearTable()
        {
            if (table.FirstCard.Path != "" && table.SecondCard.Path != "")
            {
                if (GameMode == Mode.HvsHBT)
                    if (!blue.Send(Bluetooth.BTCommands.ClrT, ""))
                        return;
                Locker();
                table.ClearTabel();
                if (GameMode == Mode.HvsC && playerOnTurn == p2)
                {
                    Draw();
                    ThrowCard(p2, computer.ThorrowCard());
                }
            }
        }
        /// <summary>
        /// The stock can be closed only while it is open, by the player on turn before leading; the
        /// closer is remembered for scoring.
        /// </summary>
        public void CloseStock(Player p)
        {
            if (!handOver)
                if (!stock.Closed && !stock.Exhausted)
                    if (p == playerOnTurn && table.FirstCard.Path == "")
                    {
                        if (GameMode == Mode.HvsHBT && p == p1)
                            if (!blue.Send(Bluetooth.BTCommands.Clos, ""))
                                return;

                        playerWhoClosed = p;
                        stock.Closed = true;
                    }
        }
        /// <summary>
        /// Both players draw, the player on turn first, and only p1's hand size is checked. In
        /// Bluetooth mode only the local player on turn can start the draw, and it is sent before
        /// it is applied.
        /// </summary>
        public void Draw()
        {
            if (!handOver)
                if (!stock.Closed && !stock.Exhausted)
                    if (p1.PlayersHand.CardCount < 5)
                    {
                        if (GameMode == Mode.HvsHBT && playerOnTurn == p1 || GameMode != Mode.HvsHBT)
                            if (table.FirstCard.Path == "")       // at that time second playerCard must be empty string
                            {
                                if (GameMode == Mode.HvsHBT)
                                    if (!blue.Send(Bluetooth.BTCommands.Draw, ""))
                                        return;

                                playerOnTurn.Draw(stock);
                                PlayerOnHold.Draw(stock);
                                Locker();
                                CardDrawed(p1, p2);
                            }
                    }
        }
        /// <summary>
        /// The same draw as Draw, without the sender check and without sending.
        /// </summary>
        public void BTDraw()
        {
            if (!handOver)
                if (!stock.Closed && !stock.Exhausted)
                    if (p1.PlayersHand.CardCount < 5)
                        if (table.FirstCard.Path == "")       // at that time second playerCard must be empty string
                        {
                            playerOnTurn.Draw(stock);
                            PlayerOnHold.Draw(stock);
                            Locker();
                            CardDrawed(p1, p2);
                        }
        }
        /// <summary>
        /// Closes the Bluetooth link if one exists.
        /// </summary>
        public void Quit()
        {
            if (blue != null)
            {
                blue.Disconnect();
                blue = null;
            }
        }

        /// <summary>
        /// These handlers relay Stock, Table, Player and Bluetooth events to this class's matching
        /// events.
        /// </summary>
        private void stock_StockClosed()
        {
            StockClosed();
        }
        private void table_TableCleard()
        {
            if (TableCleard != null)
                TableCleard();
        }
        private void player_Called20(Player p)
        {
            Called20(p);
        }
        private void player_Called40(Player p)
        {
            Called40(p);
        }
        private void player_TurnUpUsed()
        {
            TurnUpUsed();
        }
        private void stock_StockExhausted()
        {
            StockExhausted();
        }
        /// <summary>
        /// Copies the player names from Config into the current players.
        /// </summary>
        private void Config_PlayerNameChanged()
        {
            p1.Name = Config.P1name;
            p2.Name = Config.P2name;
        }
        private void blue_Message(string message)
        {
            IncomingMessage(message);
        }
    }
}
