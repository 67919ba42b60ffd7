/*
 * Collects one player's won cards in pairs and keeps the running score: the rank values of those
 * cards plus zvanja, the bonus for calling 20 or 40. TrickCount therefore includes zvanja, which
 * Count takes out and puts back around each update. NextTricks and PreviousTricks page through the
 * stored pairs with a shared position cursor and mark the tricks as opened. Setting Position to -1
 * closes them again.
 */
namespace SchnapsLibrary
{
     public class Tricks : CardCollectionBase
     {
          #region Variable Declaration

          //Private Variables
          private int trickCount = 0;
          private bool ima20 = false;
          private bool ima40 = false;
          private int zvanja = 0;
          /// <summary>
          /// -1 means no pair is being viewed; after NextTricks it rests on a pair's second card
          /// (odd), and after PreviousTricks on its first card (even).
          /// </summary>
          private int position = -1;
          private bool opened = false;
          #endregion

          #region Nested Constructor

          public Tricks()
          {
               // Twenty slots hold all ten possible tricks, two cards each.
               cards = new Card[20];
          }

          #endregion

          #region Nested Public Functions

          internal int Position
          {
               get
               {
                    return position;
               }
               set
               {
                    position = value;
                    if (position == -1)
                         opened = false;
               }
          }
          public bool Opened
          {
               get
               {
                    return opened;
               }
          }
          /// <summary>
          /// This function gets the next trick
          /// </summary>
          /// <returns>The next trick</returns>
          public Card[] NextTricks
          {
               get
               {
                    Card[] card = new Card[2];
                    // Moves to the next pair and returns it, or returns two nulls without moving
                    // when none follows. From -1, -1 % 2 is -1, so position becomes 0, cards 0 and
                    // 1 return, and position ends at 1. From 1 it reads cards 2 and 3.
                    if ((position + 1) < count)
                    {
                         if (position % 2 == 0)
                              position += 2;
                         else
                              position++;
                         card[0] = cards[position];
                         position++;
                         card[1] = cards[position];
                         opened = true;
                    }
                    return card;
               }
          }
          /// <summary>
          /// This function gets the previous trick
          /// </summary>
          /// <returns>The previous trick</returns>
          public Card[] PreviousTricks
          {
               get
               {
                    Card[] card = new Card[2];
                    // Goes back one pair, but returns it later card first. Example: from 3,
                    // position becomes 1, cards 1 and 0 return, and position ends at 0. At 0 or 1
                    // the first pair is showing, so two nulls return.
                    if (position > 1)
                    {
                         if (position % 2 != 0)
                              position -= 2;
                         else
                              position--;
                         card[0] = cards[position];
                         position--;
                         card[1] = cards[position];
                         opened = true;
                    }
                    return card;
               }
          }
          /// <summary>
          /// These are the points gained by calling
          /// a 20 or a 40.
          /// </summary>
          public int Zvanja
          {
               get
               {
                    return zvanja;
               }
          }
          /// <summary>
          /// This property is true if the player has called a 20.
          /// In addition to that, the zvanja and trick count variables 
          /// are icremented by twenty
          /// </summary>
          public bool Ima20
          {
               get
               {
                    return ima20;
               }
               set
               {
                    // Every assignment, even false or a repeat, adds 20 to both zvanja and
                    // trickCount.
                    ima20 = value;
                    zvanja += 20;
                    trickCount += 20;
               }
          }
          /// <summary>
          /// This property is true if the player has called a 40.
          /// In addition to that, the zvanja and trick count variables 
          /// are icremented by forty
          /// </summary>
          public bool Ima40
          {
               get
               {
                    return ima40;
               }
               set
               {
                    // Only the first assignment while ima40 is false adds 40; later ones change
                    // nothing.
                    if (!ima40)
                    {
                         ima40 = value;
                         zvanja += 40;
                         trickCount += 40;
                    }
               }
          }
          public int TrickCount
          {
               get
               {
                    return trickCount;
               }
               set
               {
                    trickCount = value;
               }
          }

          #endregion

          #region Public Methods

          /// <summary>
          /// Stores the two trick cards in order, then Count adds their rank values.
          /// </summary>
          public void Add(Card card1, Card card2)
          {
               cards[count] = card1;
               count++;
               cards[count] = card2;
               count++;
               Count();
          }

          #endregion Methods

          #region Private Functions

          private void Count()
          {
               // Subtracts zvanja, adds the two new ranks, then restores zvanja. Example:
               // trickCount 31 with zvanja 20 gives 11, plus As 11 and Kralj 4 makes 26, and
               // adding 20 gives 46.
               trickCount -= zvanja;
               for (int counter = count - 2; counter < count; counter++)
               {
                    TrickCount += (int)this[counter].CardRank;
               }
               trickCount += zvanja;
          }

          #endregion
     }
}
