/*
 * Chooses which hand slot the computer player, Player2, plays against Player1, and makes
 * declarations through Game along the way. ThorrowCard first checks whether it leads, shown by an
 * empty Path on the table's first card, or follows. When leading with an open stock, it may
 * replace the trump, call 40 or 20, or close the stock; otherwise it tries a chain of selectors
 * that each return -1 when no slot fits. The helpers scan the five hand slots, skip empty ones,
 * compare ranks by their integer values, and read the opponent's hand and the stock directly.
 */
namespace SchnapsLibrary
{
    public class Computer
    {
        private Game game;
        private Player comp;
        private Player opp;


        /// <summary>
        /// Both players are captured once here, so later changes to Game.Player1 or Player2 are not
        /// seen.
        /// </summary>
        public Computer(Game g)
        {
            game = g;
            comp = game.Player2;
            opp = game.Player1;
        }
        #region Thorrow Card
        /// <summary>
        /// Returns a hand slot index. ReplaceTrump, Call40, Call20 or CloseStock may be called on
        /// the game before it returns.
        /// </summary>
        internal int ThorrowCard()
        {
            if (game.table.FirstCard.Path == "")
            {
                if (game.stock.Exhausted)
                    return ExGetWinnerCard();
                else if (game.stock.Closed)
                    return ExGetWinnerCard();
                else
                {

                    // Replacing the trump does not end the choice; the declaration checks below
                    // still run in the same call.
                    if (comp.TrumpTurnUp(game.stock, game.trump))
                        game.ReplaceTrump(comp);
                    // 40 is checked before 20. After calling 40, the lowest unlocked trump-suit
                    // card is led.
                    if (comp.Ima40(game.stock, game.trump))
                    {
                        game.Call40(comp);
                        return GetBottom(game.trump.CardSuit, comp.PlayersHand);
                    }

                    else if (comp.Ima20(game.stock, game.trump))
                    {
                        game.Call20(comp);
                        return GetBottomCard(comp.PlayersHand);
                    }

                    else if (comp.GlobalPoints < opp.GlobalPoints && ShouldIClose())
                    {
                        game.CloseStock(comp);
                        return ExGetWinnerCard();
                    }
                    else if (comp.GlobalPoints > opp.GlobalPoints && ShouldIClose2())
                    {
                        game.CloseStock(comp);
                        return ExGetWinnerCard();
                    }

                    else
                    {
                        // Tries GetSuitDoesntHaveNotAsOr10, GetCardOppDontHaveAsor10,
                        // GetLowerHigerInGameNotAsOr10 and GetBotttomNonTrump in turn, then
                        // GetBottomCard; the first result that is not -1 is played.
                        int res = GetSuitDoesntHaveNotAsOr10();
                        if (res == -1)
                        {
                            res = GetCardOppDontHaveAsor10();
                            if (res == -1)
                            {
                                res = GetLowerHigerInGameNotAsOr10();
                                if (res == -1)
                                {
                                    res = GetBotttomNonTrump();
                                    if (res == -1)
                                        return GetBottomCard(comp.PlayersHand);
                                    else
                                        return res;

                                }
                                else
                                {
                                    return res;
                                }
                            }
                            else
                            {
                                return res;
                            }

                        }
                        else
                        {
                            return res;
                        }
                    }
                }
            }
            else
            {
                // This branch covers a closed or exhausted stock, or a led card that is not trump;
                // the else handles only an open stock with a trump led.
                if (game.stock.Exhausted || game.stock.Closed || game.table.FirstCard.CardSuit != game.trump.CardSuit)
                {
                    if (game.DaLiImaRS(comp.PlayersHand, game.table.FirstCard.CardRank, game.table.FirstCard.CardSuit))
                        return GetTop(comp.PlayersHand, game.table.FirstCard.CardSuit);

                    else if (!game.stock.Closed && !game.stock.Exhausted && game.table.FirstCard.CardSuit != game.trump.CardSuit && GetTop(comp.PlayersHand, game.trump.CardSuit) != -1 && (int)(comp.PlayersHand[GetTop(comp.PlayersHand, game.trump.CardSuit)].CardRank + (int)game.table.FirstCard.CardRank + comp.PlayersTricks.TrickCount) >= 66)
                        return GetTop(comp.PlayersHand, game.trump.CardSuit);

                    else if (!game.stock.Closed && !game.stock.Exhausted && game.table.FirstCard.CardSuit != game.trump.CardSuit && (int)game.table.FirstCard.CardRank > 4 && GetTop(comp.PlayersHand, game.trump.CardSuit) != -1 && (int)(comp.PlayersHand[GetTop(comp.PlayersHand, game.trump.CardSuit)].CardRank) > 4)
                        return GetTop(comp.PlayersHand, game.trump.CardSuit);

                    else if (!game.stock.Closed && !game.stock.Exhausted && game.table.FirstCard.CardSuit == game.trump.CardSuit)
                        if (GetBotttomNonTrump() != -1 && (int)(comp.PlayersHand[GetBotttomNonTrump()].CardRank + (int)game.table.FirstCard.CardRank) + opp.PlayersTricks.TrickCount >= 66)
                        {
                            int temp = GetTop(comp.PlayersHand, game.trump.CardSuit);
                            if (temp != -1)
                                return temp;
                            else
                                return GetBottomCard(comp.PlayersHand);
                        }
                        else
                            return GetBottomCard(comp.PlayersHand);

                    else if (game.DaLiImaSuit(comp.PlayersHand, game.table.FirstCard.CardSuit))
                        return GetBottom(game.table.FirstCard.CardSuit, comp.PlayersHand);

                    else
                        return GetBottomCard(comp.PlayersHand);

                    

                }
                else
                {
                   
                    // With a trump led and the stock open: if our lowest non-trump plus the led
                    // card plus the opponent's TrickCount would reach 66, it plays the lowest
                    // trump ranked above the led card through GetLowerWinner instead.
                    if (GetBotttomNonTrump() != -1 && (int)(comp.PlayersHand[GetBotttomNonTrump()].CardRank + (int)game.table.FirstCard.CardRank) + opp.PlayersTricks.TrickCount >= 66)
                    {
                        int res = GetLowerWinner(game.trump.CardSuit, game.table.FirstCard.CardRank);
                        if (res == -1)
                            return GetBottomCard(comp.PlayersHand);
                        else
                            return res;
                    }
                    else if (GetBotttomNonTrump() != -1)
                        return GetBotttomNonTrump();
                    else
                    {
                        int res = GetLowerWinner(game.trump.CardSuit, game.table.FirstCard.CardRank);
                        if (res == -1)
                            return GetBottomCard(comp.PlayersHand);
                        else
                            return res;
                    }
                }
            }
        }
        #endregion

        #region Get Lovely Cards
        /// <summary>
        /// Lowest non-trump with a rank value below 10 for which HigherInGame finds nothing higher;
        /// the strict &lt; keeps the earlier slot when ranks are equal. Returns -1 if none
        /// qualifies.
        /// </summary>
        private int GetLowerHigerInGameNotAsOr10()
        {
            int r = -1;
            for (int i = 0; i < 5; i++)
            {

                if (comp.PlayersHand[i].Path != "" && comp.PlayersHand[i].CardSuit != game.trump.CardSuit)
                    if ((int)comp.PlayersHand[i].CardRank < 10 && !HigherInGame(comp.PlayersHand[i].CardSuit, comp.PlayersHand[i].CardRank))
                    {

                        if (r == -1)
                        {
                            r = i;
                        }
                        else if ((int)comp.PlayersHand[i].CardRank < (int)comp.PlayersHand[r].CardRank)
                            r = i;
                    }
            }

            return r;
        }

        /// <summary>
        /// Same selection, but a card qualifies when game.DaLiImaSuit returns false for the
        /// opponent's hand and the card's suit.
        /// </summary>
        private int GetSuitDoesntHaveNotAsOr10()
        {
            int r = -1;
            for (int i = 0; i < 5; i++)
            {

                if (comp.PlayersHand[i].Path != "" && comp.PlayersHand[i].CardSuit != game.trump.CardSuit)
                    if ((int)comp.PlayersHand[i].CardRank < 10 && !game.DaLiImaSuit(opp.PlayersHand, comp.PlayersHand[i].CardSuit))
                    {

                        if (r == -1)
                        {
                            r = i;
                        }
                        else if ((int)comp.PlayersHand[i].CardRank < (int)comp.PlayersHand[r].CardRank)
                            r = i;
                    }
            }

            return r;
        }

        /// <summary>
        /// Same selection again, with the test that game.DaLiImaRS returns false for the opponent's
        /// hand and the card's rank and suit.
        /// </summary>
        private int GetCardOppDontHaveAsor10()
        {
            int r = -1;
            for (int i = 0; i < 5; i++)
            {

                if (comp.PlayersHand[i].Path != "" && comp.PlayersHand[i].CardSuit != game.trump.CardSuit)
                    if ((int)comp.PlayersHand[i].CardRank < 10 && !game.DaLiImaRS(opp.PlayersHand, comp.PlayersHand[i].CardRank, comp.PlayersHand[i].CardSuit))
                    {
                     
                        if (r == -1)
                        {
                            r = i;
                        }
                        else if ((int)comp.PlayersHand[i].CardRank < (int)comp.PlayersHand[r].CardRank)
                            r = i;
                    }
            }

            return r;
        }

        /// <summary>
        /// Averages the rank values of stock slots 1 onward and of the opponent's occupied slots;
        /// stock slot 0 is left out of both the sum and the count. The division is integer, so a
        /// sum of 40 over 9 cards gives 4.
        /// </summary>
        private decimal AvgLeftCValue()
        {
            int cardCount = game.stock.CardCount + opp.PlayersHand.CardCount - 1;
            int sum = 0;
            for (int i = 1; i < game.stock.CardCount; i++)
            {
                sum += (int)game.stock[i].CardRank;
            }

            for (int i = 0; i < 5; i++)
            {
                if (opp.PlayersHand[i].Path != "")
                    sum += (int)opp.PlayersHand[i].CardRank;
            }
            return sum / cardCount;
        }

        /// <summary>
        /// Simulates playing out the hands and returns true when the computer's tally reaches 66.
        /// Pass one plays trumps that outrank the opponent's top trump. Pass two plays non-trumps
        /// for which DaLiImaSuit is true and DaLiImaRS false, or for which DaLiImaSuit is false for
        /// both the suit and trump. Pass three plays the remaining trumps.
        /// </summary>
        private bool ShouldIClose2()
        {
            Hand ourc = (Hand)comp.PlayersHand.Clone();
            Hand oppc = (Hand)opp.PlayersHand.Clone();
            // The tally starts from the tricks already taken and adds the rank values of both
            // cards in each simulated trick.
            int nas = comp.PlayersTricks.TrickCount;
            for (int i = 0; i < 5; i++)
            {
                if (ourc[i].Path != "" && ourc[i].CardSuit == game.trump.CardSuit)
                {
                    bool hasTrump = game.DaLiImaSuit(oppc, game.trump.CardSuit);
                    // The opponent's clone is taken to answer with its lowest unlocked trump.
                    if (hasTrump && (int)oppc[GetTop(oppc, game.trump.CardSuit)].CardRank < (int)ourc[i].CardRank)
                    {
                        nas += (int)ourc[i].CardRank;
                        ourc.Throw(i);

                        int tempIn = GetBottom(game.trump.CardSuit, oppc);
                        nas += (int)oppc[tempIn].CardRank;
                        oppc.Throw(tempIn);
                        // Setting i to -1 restarts the scan at slot 0 after each simulated trick,
                        // because the loop increment runs next.
                        i = -1;
                    }
                }
            }
            for (int i = 0; i < 5; i++)
            {
                if (ourc[i].Path != "" && ourc[i].CardSuit != game.trump.CardSuit)
                {
                    bool hasTrump = game.DaLiImaSuit(oppc, game.trump.CardSuit);
                    if (game.DaLiImaSuit(oppc, ourc[i].CardSuit))
                    {
                        if (!game.DaLiImaRS(oppc, ourc[i].CardRank, ourc[i].CardSuit))
                        {
                            Suit led = ourc[i].CardSuit;
                            nas += (int)ourc[i].CardRank;
                            ourc.Throw(i);

                            int tempIn = GetBottom(led, oppc);
                            nas += (int)oppc[tempIn].CardRank;
                            oppc.Throw(tempIn);
                            i = -1;
                        }

                    }
                    else if (!hasTrump)
                    {
                        nas += (int)ourc[i].CardRank;
                        ourc.Throw(i);
                        int tempIn = GetBottomCard(oppc);
                        nas += (int)oppc[tempIn].CardRank;
                        oppc.Throw(tempIn);
                        i = -1;
                    }
                }
            }

            // The remaining trumps are played only once DaLiImaSuit finds no trump in the
            // opponent's clone.
            if (!game.DaLiImaSuit(oppc, game.trump.CardSuit))
            {
                for (int i = 0; i < 5; i++)
                {
                    if (ourc[i].Path != "" && ourc[i].CardSuit == game.trump.CardSuit)
                    {
                        nas += (int)ourc[i].CardRank;
                        ourc.Throw(i);
                        int tempIn = GetBottomCard(oppc);
                        nas += (int)oppc[tempIn].CardRank;
                        oppc.Throw(tempIn);
                        i = -1;
                    }
                }
            }

            if (nas >= 66)
                return true;
            else
                return false;
        }

        /// <summary>
        /// Computes sum as the rank total of the hand; s and d record whether the trump-suit
        /// Rank.As and Rank.Desetka are held. higherGame stays true only if no non-trump card faces
        /// a higher card of its suit in the stock or the opponent's hand. It returns true when s, d
        /// and higherGame all hold and sum plus TrickCount plus avgValue reaches 66, or when s
        /// holds, sum exceeds avgValue, and that same total reaches 66.
        /// </summary>
        private bool ShouldIClose()
        {
            // avgValue is either 1 or 1 plus the stock count divided by the opponent's card count
            // and then by 10, all in integer arithmetic; for example, 9 in stock and 5 in hand
            // give 1 + 0 = 1.
            decimal avgValue = AvgLeftCValue() * opp.PlayersHand.CardCount * game.stock.CardCount / opp.PlayersHand.CardCount >= 1 ? 1 + game.stock.CardCount / opp.PlayersHand.CardCount / 10 : 1;
            int sum = 0;
            bool s = false;
            bool d = false;
            for (int i = 0; i < 5; i++)
            {
                if (comp.PlayersHand[i].Path != "")
                {
                    sum += (int)comp.PlayersHand[i].CardRank;
                    if (comp.PlayersHand[i].CardRank == Rank.As && comp.PlayersHand[i].CardSuit == game.trump.CardSuit)
                        s = true;
                    if (comp.PlayersHand[i].CardRank == Rank.Desetka && comp.PlayersHand[i].CardSuit == game.trump.CardSuit)
                        d = true;
                }
            }

            bool higherGame = true;

            for (int i = 0; i < 5; i++)
            {
                if (comp.PlayersHand[i].Path != "" && comp.PlayersHand[i].CardSuit != game.trump.CardSuit && HigherInGame(comp.PlayersHand[i].CardSuit, comp.PlayersHand[i].CardRank))
                    higherGame = false;
            }


            if (s && d != false && higherGame != false && sum + comp.PlayersTricks.TrickCount + avgValue >= 66)
                return true;
            else if (s && sum > avgValue && sum + comp.PlayersTricks.TrickCount + avgValue >= 66)
                return true;
            else
                return false;
        }

        private int ClGetPossibleWinner()
        {
            int i = -1;
            for (int j = 0; j < 5; j++)
            {
                if (comp.PlayersHand[j].Path != "" && comp.PlayersHand[j].CardSuit == game.trump.CardSuit && !HigherInGame(comp.PlayersHand[j].CardSuit, comp.PlayersHand[j].CardRank) && game.PlayerWhoClosed != opp && LowerInGame(game.trump.CardSuit, comp.PlayersHand[j].CardRank))
                    i = j;
            }
            if (i == -1)
            {
                for (int j = 0; j < 5; j++)
                {
                    if (comp.PlayersHand[j].Path != "" && comp.PlayersHand[j].CardSuit != game.trump.CardSuit && LowerInGame(comp.PlayersHand[j].CardSuit, comp.PlayersHand[j].CardRank) && !HigherInGame(comp.PlayersHand[j].CardSuit, comp.PlayersHand[j].CardRank) && game.PlayerWhoClosed != opp)
                        i = j;
                }
                if (i == -1)
                {
                    i = GetTopNonTrump();

                    if (i == -1)
                        i = GetBottomCard(comp.PlayersHand);


                    return i;
                }
                else
                    return i;
            }
            else
                return i;

        }

        private bool LowerInGame(Suit suit, Rank rank)
        {
            bool result = false;
            for (int i = 1; i < game.stock.CardCount; i++)
                if (game.stock[i].CardSuit == suit && (int)game.stock[i].CardRank < (int)rank)
                {
                    result = true;
                    return result;
                }
            for (int i = 0; i < 5; i++)
            {
                if (opp.PlayersHand[i].Path != "" && opp.PlayersHand[i].CardSuit == suit && (int)opp.PlayersHand[i].CardRank < (int)rank)
                {
                    result = true;
                    break;
                }
            }
            return result;
        }

        /// <summary>
        /// Returns true at the first card of the suit with a higher rank value, found either in
        /// stock slots 1 onward or among the opponent's occupied slots.
        /// </summary>
        private bool HigherInGame(Suit suit, Rank rank)
        {
            bool result = false;
            for (int i = 1; i < game.stock.CardCount; i++)
                if (game.stock[i].CardSuit == suit && (int)game.stock[i].CardRank > (int)rank)
                {
                    result = true;
                    return result;
                }
            for (int i = 0; i < 5; i++)
            {
                if (opp.PlayersHand[i].Path != "" && opp.PlayersHand[i].CardSuit == suit && (int)opp.PlayersHand[i].CardRank > (int)rank)
                {
                    result = true;
                    break;
                }
            }
            return result;
        }

        /// <summary>
        /// Among non-trumps, a card qualifies when DaLiImaSuit is true but DaLiImaRS is false for
        /// the opponent, which gives our top card of that suit. It also qualifies when the opponent
        /// has neither that suit nor trumps. A later qualifying slot overrides an earlier one.
        /// </summary>
        private int ExGetWinnerCard()
        {
            int winner = -1;
            bool hasTrumps = game.DaLiImaSuit(opp.PlayersHand, game.trump.CardSuit);

            for (int i = 0; i < 5; i++)
            {
                if (comp.PlayersHand[i].Path != "" && comp.PlayersHand[i].CardSuit != game.trump.CardSuit)
                {
                    if (game.DaLiImaSuit(opp.PlayersHand, comp.PlayersHand[i].CardSuit))
                    {
                        if (!game.DaLiImaRS(opp.PlayersHand, comp.PlayersHand[i].CardRank, comp.PlayersHand[i].CardSuit))
                            winner = GetTop(comp.PlayersHand, comp.PlayersHand[i].CardSuit);
                    }
                    else if (!hasTrumps)
                    {
                        winner = i;
                    }
                }
            }

            // Failing that, it tries to beat the opponent's top trump with our lowest trump above
            // it. Next comes the lowest card in a suit the opponent lacks, where <= lets a later
            // equal rank win, and last the lowest unlocked card.
            if (winner == -1)
            {
                int temp = GetTop(opp.PlayersHand, game.trump.CardSuit);
                if (temp != -1)
                    winner = GetLowerWinner(game.trump.CardSuit, opp.PlayersHand[temp].CardRank);

                if (winner == -1)
                {
                    Rank rank = Rank.As;

                    for (int i = 0; i < 5; i++)
                    {
                        if (comp.PlayersHand[i].Path != "" && (int)comp.PlayersHand[i].CardRank <= (int)rank && !game.DaLiImaSuit(opp.PlayersHand, comp.PlayersHand[i].CardSuit))
                        {
                            winner = i;
                            rank = comp.PlayersHand[i].CardRank;
                        }
                    }
                    if (winner == -1)
                        return GetBottomCard(comp.PlayersHand);
                }
                return winner;
            }
            else
                return winner;
        }

        private int GetLowerWinner(Suit suit, Rank rank)//-1 if there is not winner
        {
            // GetTop first confirms that our best card of the suit beats rank, and the scan then
            // narrows to the smallest card that does; with values 3, 7 and 9 and rank 5, it
            // settles on 7.
            int i = GetTop(comp.PlayersHand, suit);

            if (i == -1)
                return -1;
            else
                if ((int)comp.PlayersHand[i].CardRank > (int)rank)
                {
                    for (int j = 0; j < 5; j++)
                    {
                        if (comp.PlayersHand[j].Path != "" && comp.PlayersHand[j].CardSuit == suit && (int)comp.PlayersHand[j].CardRank > (int)rank && (int)comp.PlayersHand[j].CardRank < (int)comp.PlayersHand[i].CardRank)
                            i = j;
                    }
                    return i;
                }
                else return -1;
        }   

        /// <summary>
        /// Ignores Locked. Because of &gt;=, the later slot wins when ranks are equal, and -1 means
        /// no card of the suit has a value of at least Rank.Decko's.
        /// </summary>
        private int GetTop(Hand hand, Suit suit)
        {
            int top = -1;
            Rank rank = Rank.Decko;

            for (int i = 0; i < 5; i++)
            {
                if (hand[i].Path != "" && hand[i].CardSuit == suit && (int)hand[i].CardRank >= (int)rank)
                {
                    top = i;
                    rank = hand[i].CardRank;
                }
            }

            return top;
        }

        /// <summary>
        /// Lowest unlocked card of the suit; because of &lt;=, the later slot wins when ranks are
        /// equal, and -1 means none qualifies.
        /// </summary>
        private int GetBottom(Suit suit, Hand hand)
        {
            int bottom = -1;
            Rank rank = Rank.As;

            for (int i = 0; i < 5; i++)
            {
                if (hand[i].Path != "" && !hand[i].Locked && hand[i].CardSuit == suit && (int)hand[i].CardRank <= (int)rank)
                {
                    bottom = i;
                    rank = hand[i].CardRank;
                }
            }

            return bottom;
        }

        /// <summary>
        /// Same rule as GetBottom across all suits, used as the last resort in most chains above.
        /// </summary>
        private int GetBottomCard(Hand hand)
        {
            int bottom = -1;
            Rank rank = Rank.As;

            for (int i = 0; i < 5; i++)
            {
                if (hand[i].Path != "" && !hand[i].Locked && (int)hand[i].CardRank <= (int)rank && !hand[i].Locked)
                {
                    bottom = i;
                    rank = hand[i].CardRank;
                }
            }

            return bottom;
        }


        private int GetTopNonTrump()
        {
            int top = -1;
            Rank rank = Rank.Decko;

            for (int i = 0; i < 5; i++)
            {
                if (comp.PlayersHand[i].Path != "" && comp.PlayersHand[i].CardSuit != game.trump.CardSuit && (int)comp.PlayersHand[i].CardRank >= (int)rank)
                {
                    top = i;
                    rank = comp.PlayersHand[i].CardRank;
                }
            }

            return top;
        }

        /// <summary>
        /// Lowest non-trump card; unlike GetBottom, it does not check Locked.
        /// </summary>
        private int GetBotttomNonTrump()
        {
            int bottom = -1;
            Rank rank = Rank.As;

            for (int i = 0; i < 5; i++)
            {
                if (comp.PlayersHand[i].Path != "" && comp.PlayersHand[i].CardSuit != game.trump.CardSuit && (int)comp.PlayersHand[i].CardRank <= (int)rank)
                {
                    bottom = i;
                    rank = comp.PlayersHand[i].CardRank;
                }
            }

            return bottom;
        }


        #endregion
    }
}
