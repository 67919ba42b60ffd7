/*
 * Holds one player's hand, won tricks and global score, and applies the hand-level rules for
 * exchanging the trump Decko and calling a Baba–Kralj pair: a 20 in a non-trump suit or a 40 in
 * trump. TrumpTurnUp, Ima20 and Ima40 only report whether a move is possible, and only while the
 * stock is neither closed nor exhausted. UseTurnUp, Lock20 and Lock40 then carry the move out.
 * Lock20 and Lock40 lock the whole hand except the called pair and credit the points through a
 * Tricks object. The performing methods invoke their backing delegates directly, so a handler must
 * be subscribed before they run.
 */
using System;

namespace SchnapsLibrary
{
     public class Player
     {
          #region Variable Declaration

          //Private Variables
          private int globalPoints = 7;
          private string name;
          private Hand hand = new Hand();
          private Tricks tricks = new Tricks();
          private bool handOpened = false;

          //Events
          private PlayerEventArgs Called20Event;
          private PlayerEventArgs Called40Event;
          private GameEvent TurnUpUsedEvent;

          #endregion

          #region Event Declaration

          /// <summary>
          /// The custom accessors only combine handlers into the private backing delegates, which
          /// UseTurnUp, Lock20 and Lock40 invoke directly.
          /// </summary>
          public event PlayerEventArgs Called20
          {
               add
               {
                    Called20Event += value;
               }
               remove
               {
                    Called20Event -= value;
               }
          }
          public event PlayerEventArgs Called40
          {
               add
               {
                    Called40Event += value;
               }
               remove
               {
                    Called40Event -= value;
               }
          }
          public event GameEvent TurnUpUsed
          {
               add
               {
                    TurnUpUsedEvent += value;
               }
               remove
               {
                    TurnUpUsedEvent -= value;
               }
          }

          #endregion

          #region Nested Public Event Functions

          /// <summary>
          /// A plain stored flag; no method of this class reads or changes it.
          /// </summary>
          internal bool HandOpened
          {
               get
               {
                    return handOpened;
               }
               set
               {
                    handOpened = value;
               }
          }
          /// <summary>
          /// This is the player's name
          /// </summary>
          public String Name
          {
               get
               {
                    return name;
               }
               set
               {
                    name = value;
               }
          }
          /// <summary>
          /// This is the player's global points
          /// </summary>
          public int GlobalPoints
          {
               get
               {
                    return globalPoints;
               }
               set
               {
                    globalPoints = value;
               }
          }
          /// <summary>
          /// This is the player's hand
          /// </summary>
          public Hand PlayersHand
          {
               get
               {
                    return hand;
               }
               set
               {
                    hand = value;
               }
          }
          /// <summary>
          /// This is the player's tricks
          /// </summary>
          public Tricks PlayersTricks
          {
               get
               {
                    return tricks;
               }
               set
               {
                    tricks = value;
               }
          }

          #endregion

          #region Methods

          /// <summary>
          /// Passes the index straight to Hand.Throw and returns whatever card it gives back.
          /// </summary>
          public Card Throw(int cardNumber)
          {
               return hand.Throw(cardNumber);
          }
          /// <summary>
          /// Takes the top stock card through ReturnNext and appends it to the hand. When that
          /// empties the stock, the stock raises its exhausted event during this call.
          /// </summary>
          public void Draw(Stock stock)
          {
               hand.Add(stock.ReturnNext());
          }
          /// <summary>
          /// True when the stock is open and not exhausted and any hand card is the Decko of the
          /// trump suit. The scan keeps going after a match, but the result is the same.
          /// </summary>
          public bool TrumpTurnUp(Stock stock, Trump trump)
          {
               bool test = false;
               if (!stock.Closed && !stock.Exhausted)
               {
                    for (int counter = 0; counter < hand.CardCount; counter++)
                    {
                         if (hand[counter].CardSuit == trump.CardSuit && hand[counter].CardRank == Rank.Decko)
                         {
                              test = true;
                         }
                    }
               }
               return test;
          }
          /// <summary>
          /// Swaps the first trump Decko in the hand with stock slot 0, the face-up trump card,
          /// then shows the Decko as the visible card. It does not check the stock's state, so
          /// callers use TrumpTurnUp first. If no Decko is held, nothing changes and no event
          /// fires.
          /// </summary>
          public void UseTurnUp(Stock stock, Trump trump)
          {
               for (int counter = 0; counter < hand.CardCount; counter++)
               {
                    if (hand[counter].CardSuit == trump.CardSuit && hand[counter].CardRank == Rank.Decko)
                    {
                         Card card = new Card();
                         card = stock[0];
                         stock[0] = hand[counter];
                         hand[counter] = card;
                         // The card taken from the stock is unlocked so it can be played whatever
                         // lock state it carried.
                         hand[counter].Locked = false;
                         stock.VisibleCard = stock[0];
                         TurnUpUsedEvent();
                         break;
                    }
               }
          }
          /// <summary>
          /// Looks for a Baba and a Kralj of one non-trump suit. The outer loop skips the last
          /// index because a partner must lie later, and the inner loop searches only later cards.
          /// Example with trump Herc: hand Pik Baba, Kara Desetka, Pik Kralj; index 0 pairs with
          /// index 2, so the result is true.
          /// </summary>
          public bool Ima20(Stock stock, Trump trump)
          {
               bool ima20 = false;
               if (!stock.Closed && !stock.Exhausted)
               {
                    for (int counter = 0; counter < hand.CardCount; counter++)
                    {
                         if (counter < (hand.CardCount - 1))
                         {
                              if (hand[counter].CardRank == Rank.Baba || hand[counter].CardRank == Rank.Kralj)
                              {
                                   if (hand[counter].CardSuit != trump.CardSuit)
                                   {
                                        for (int secondCounter = counter + 1; secondCounter < hand.CardCount; secondCounter++)
                                        {
                                             if (hand[secondCounter].CardSuit == hand[counter].CardSuit)
                                             {
                                                  if (hand[secondCounter].CardRank == Rank.Kralj || hand[secondCounter].CardRank == Rank.Baba)
                                                       ima20 = true;
                                             }
                                        }
                                   }
                              }
                         }
                    }
               }
               return ima20;
          }
          /// <summary>
          /// Same forward pair search as Ima20, but only pairs in the trump suit count.
          /// </summary>
          public bool Ima40(Stock stock, Trump trump)
          {
               bool ima40 = false;
               if (!stock.Closed && !stock.Exhausted)
               {
                    for (int counter = 0; counter < hand.CardCount; counter++)
                    {
                         if (counter < (hand.CardCount - 1) && hand[counter].CardSuit == trump.CardSuit)
                         {
                              if (hand[counter].CardRank == Rank.Baba || hand[counter].CardRank == Rank.Kralj)
                              {
                                   for (int secondCounter = counter + 1; secondCounter < hand.CardCount; secondCounter++)
                                   {
                                        if (hand[secondCounter].CardSuit == hand[counter].CardSuit)
                                        {
                                             if (hand[secondCounter].CardRank == Rank.Kralj || hand[secondCounter].CardRank == Rank.Baba)
                                                  ima40 = true;
                                        }
                                   }
                              }
                         }
                    }
               }
               return ima40;
          }
          /// <summary>
          /// First locks every card, then unlocks each Baba–Kralj pair in a non-trump suit, so only
          /// called cards stay playable. With several such pairs, all are unlocked but 20 is
          /// credited once. The points go to the tricks argument passed in, not necessarily
          /// PlayersTricks. With no pair, the whole hand stays locked and the event still fires.
          /// </summary>
          public void Lock20(Stock stock, Trump trump, Tricks tricks)
          {
               bool test = false;
               for (int counter = 0; counter < hand.CardCount; counter++)
               {
                    hand[counter].Locked = true;
               }
               for (int counter = 0; counter < hand.CardCount; counter++)
               {
                    if (counter < (hand.CardCount - 1) && hand[counter].CardSuit != trump.CardSuit)
                    {
                         if (hand[counter].CardRank == Rank.Baba || hand[counter].CardRank == Rank.Kralj)
                         {
                              for (int secondCounter = counter + 1; secondCounter < hand.CardCount; secondCounter++)
                              {
                                   if (hand[secondCounter].CardSuit == hand[counter].CardSuit)
                                   {
                                        if (hand[secondCounter].CardRank == Rank.Kralj || hand[secondCounter].CardRank == Rank.Baba)
                                        {
                                             hand[counter].Locked = false;
                                             hand[secondCounter].Locked = false;
                                             if (!test)
                                             {
                                                  // Each assignment to Tricks.Ima20 adds 20 points, so
                                                  // the test flag limits it to one per call.
                                                  tricks.Ima20 = true;
                                                  test = true;
                                             }
                                        }
                                   }
                              }
                         }
                    }
               }
               Called20Event(this);
          }
          /// <summary>
          /// Locks the whole hand, then unlocks the first trump Baba or Kralj and its partner and
          /// credits 40 through Tricks.Ima40. Tricks.Ima40 adds that bonus at most once per Tricks
          /// object.
          /// </summary>
          public void Lock40(Stock stock, Trump trump, Tricks tricks)
          {
               for (int counter = 0; counter < hand.CardCount; counter++)
               {
                    hand[counter].Locked = true;
               }
               for (int counter = 0; counter < hand.CardCount; counter++)
               {
                    if (counter < (hand.CardCount - 1))
                    {
                         if (hand[counter].CardRank == Rank.Baba || hand[counter].CardRank == Rank.Kralj)
                         {
                              if (hand[counter].CardSuit == trump.CardSuit)
                              {
                                   for (int secondCounter = counter + 1; secondCounter < hand.CardCount; secondCounter++)
                                   {
                                        if (hand[secondCounter].CardSuit == hand[counter].CardSuit)
                                        {
                                             if (hand[secondCounter].CardRank == Rank.Kralj || hand[secondCounter].CardRank == Rank.Baba)
                                             {
                                                  hand[counter].Locked = false;
                                                  hand[secondCounter].Locked = false;
                                                  tricks.Ima40 = true;
                                                  break;
                                             }
                                        }
                                   }
                                   // Runs after the inner search, so the outer scan ends at the
                                   // first trump Baba or Kralj; its partner, if held, can only sit
                                   // at a later index.
                                   break;
                              }
                         }
                    }
               }
               Called40Event(this);
          }
          /// <summary>
          /// Appends each card's Path followed by a comma, so the result keeps a trailing comma, as
          /// in "a,b,". An empty hand gives an empty string. Unlike Stock.BuildStockCards, nothing
          /// is trimmed.
          /// </summary>
          internal string BuildHandCards()
          {
               string hCards = "";
               for (int counter = 0; counter < hand.CardCount; counter++)
               {
                    hCards = hCards + hand[counter].Path + ",";
               }
               return hCards;
          }

          #endregion Methods
     }
}
