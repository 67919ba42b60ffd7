/*
 * Builds the 20-card deck from image paths, shuffles it, and deals it either at random or in a
 * fixed order read from a comma-separated string. The static resolvers derive each card's suit and
 * rank from substrings of its path. Deal gives each player five cards, puts the other ten in the
 * stock and returns the trump card. BTdeal rebuilds a deal from a string, and LastCardOrder
 * exposes the order of the last shuffle or string deal.
 */
using System;

namespace SchnapsLibrary
{
     public class Spil : CardCollectionBase
     {
          #region Variable Declaration

          //Private Variables
          private string[] paths = new string[20];
          #endregion

          #region Nested Constructor

          /// <summary>
          /// Keeps the caller's path array by reference and creates 20 blank cards. Mix fills only
          /// slots whose Path is empty.
          /// </summary>
          public Spil(String[] cardPaths)
          {
               paths = cardPaths;
               cards = new Card[20];
               for (int i = 0; i < 20; i++)
               {
                    cards[i] = new Card();
               }
          }

          #endregion

          #region Private Shuffle Variables

          internal String[] LastCardOrder
          {
               get
               {
                    return paths;
               }
               set
               {
                    paths = value;
               }
          }
          /// <summary>
          /// Places path number counter into a randomly chosen free slot and retries until it hits
          /// one, so each of the 20 paths lands in exactly one slot.
          /// </summary>
          private void Mix()
          {
               int r;
               for (int counter = 0; counter < 20; )
               {
                    Random rnd = new Random();
                    r = rnd.Next(0, 20);
                    if (cards[r].Path == "")
                    {
                         cards[r].Path = paths[counter];
                         cards[r].CardSuit = SuitResolver(cards[r].Path);
                         cards[r].CardRank = RankResolver(cards[r].Path);
                         counter++;
                    }
               }
               // Rewrites paths in shuffled order, which also changes the array given to the
               // constructor, so LastCardOrder matches the deck just dealt.
               for (int counter = 0; counter < 20; counter++)
               {
                    paths[counter] = cards[counter].Path;
               }
          }

          #endregion

          #region Public Static Resolver Functions

          /// <summary>
          /// Returns the first suit name found as a substring, checked in the order Herc, Kara,
          /// Pik, Tref. A path containing none of them falls back to Herc.
          /// </summary>
          public static Suit SuitResolver(String Path)
          {
               if (Path.IndexOf("Herc") != -1)
                    return Suit.Herc;
               else if (Path.IndexOf("Kara") != -1)
                    return Suit.Kara;
               else if (Path.IndexOf("Pik") != -1)
                    return Suit.Pik;
               else if (Path.IndexOf("Tref") != -1)
                    return Suit.Tref;
               else
                    return Suit.Herc;
          }
          /// <summary>
          /// Checks the whole string for 2, 3, 4, 10 and 11 in that order and returns the first
          /// hit, defaulting to As. For example, a path containing both 3 and 10 resolves to Baba.
          /// </summary>
          public static Rank RankResolver(String Path)
          {
               if (Path.IndexOf("2") != -1)
                    return Rank.Decko;
               else if (Path.IndexOf("3") != -1)
                    return Rank.Baba;
               else if (Path.IndexOf("4") != -1)
                    return Rank.Kralj;
               else if (Path.IndexOf("10") != -1)
                    return Rank.Desetka;
               else if (Path.IndexOf("11") != -1)
                    return Rank.As;
               else
                    return Rank.As;
          }

          #endregion

          #region Nested Public Event Functions

          /// <summary>
          /// Deals cards and returns the trump card
          /// </summary>
          public Card Deal(Player player1, Player player2, Stock stock)
          {
               Mix();
               Random rnd = new Random();
               // For each of the first ten shuffled cards, a draw from 1 to 100 picks the
               // receiver: over 50 means player1. Once one hand holds five, the other takes the
               // rest, so hands that start empty end with five each. Example: if player2 fills
               // after seven cards, cards 7 to 9 go to player1.
               for (int counter = 0; counter < 10; counter++)
               {
                    int number = rnd.Next(1, 101);
                    if (player2.PlayersHand.CardCount == 5 || (number > 50 && player1.PlayersHand.CardCount < 5))
                    {
                         player1.PlayersHand.Add(cards[counter]);
                    }
                    else if (player1.PlayersHand.CardCount == 5 || (number < 51 && player2.PlayersHand.CardCount < 5))
                    {
                         player2.PlayersHand.Add(cards[counter]);
                    }
               }
               // Stock.Add fills from slot 9 downward, so cards 11 to 19 take slots 9 to 1 and
               // card 10, added last, lands in slot 0 and is drawn last.
               for (int counter = 11; counter < 20; counter++)
               {
                    stock.Add(cards[counter]);
               }
               // Card 10 is both the bottom stock card and the returned trump card.
               stock.Add(cards[10]);
               stock.VisibleCard = stock[0];
               return cards[10];
          }
          /// <summary>
          /// Deals playing cards using cards strings functionality
          /// </summary>
          public Card BTdeal(Player player1, Player player2, Stock stock, String strCards)
          {
               // Every G and F character left in the string is then turned into G when
               // Config.GermanSuit converts to true, and into F otherwise.
               strCards = strCards.Replace("Deal", "");
               strCards = strCards.Replace("G", Convert.ToBoolean(Config.GermanSuit) ? "G" : "F");
               strCards = strCards.Replace("F", Convert.ToBoolean(Config.GermanSuit) ? "G" : "F");
               String[] splitCards = strCards.Split(',');
               // Needs at least 20 comma-separated entries: 0 to 4 go to player1, 5 to 9 to
               // player2 and 10 to 19 to the stock, and paths takes this order. Because Stock.Add
               // fills backwards, entry 19 ends in slot 0, which matches the top-down order of
               // BuildStockCards.
               for (int counter = 0; counter < 20; counter++)
               {
                    Card card = new Card();
                    card.CardRank = RankResolver(splitCards[counter]);
                    card.CardSuit = SuitResolver(splitCards[counter]);
                    paths[counter] = splitCards[counter];
                    card.Path = splitCards[counter];
                    if (counter < 5)
                         player1.PlayersHand.Add(card);
                    else if (counter < 10)
                         player2.PlayersHand.Add(card);
                    else
                         stock.Add(card);
               }
               // The card in slot 0, entry 19, becomes both the visible card and the returned
               // trump.
               stock.VisibleCard = stock[0];
               return stock[0];
          }

          #endregion
     }
}
