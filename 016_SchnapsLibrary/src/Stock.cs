/*
 * Holds up to ten undealt cards, filled from the highest slot down so that the last card added
 * sits in slot 0 and is drawn last. ReturnNext takes the top card and marks the stock exhausted
 * once it empties. Setting Closed or Exhausted to true raises the matching internal event, which
 * needs a subscriber. BuildStockCards lists the remaining cards in draw order.
 */
namespace SchnapsLibrary
{
     public class Stock : CardCollectionBase
     {
          #region Variable Declaration

          //Private Variables
          private Card visibleCard = new Card();
          private bool closed = false;
          private bool exhausted = false;

          //Events
          private GameEvent StockClosedEvent;
          private GameEvent StockExhaustedEvent;

          #endregion

          #region Event Declaration

          internal event GameEvent StockClosed
          {
               add
               {
                    StockClosedEvent += value;
               }
               remove
               {
                    StockClosedEvent -= value;
               }
          }

          internal event GameEvent StockExhausted
          {
               add
               {
                    StockExhaustedEvent += value;
               }
               remove
               {
                    StockExhaustedEvent -= value;
               }
          }

          #endregion

          #region Nested Constructor

          public Stock()
          {
               // Capacity is ten, and Add computes the slot as 10 - count, so an eleventh Add
               // would target slot -1.
               cards = new Card[10];
          }

          #endregion

          #region Nested Public Properties

          /// <summary>
          /// This is true once the last card
          /// has been drawn from the stock
          /// </summary>
          public bool Exhausted
          {
               get
               {
                    return exhausted;
               }
               set
               {
                    exhausted = value;
                    // Fires on every assignment of true, including a repeated one; false raises
                    // nothing.
                    if (value == true)
                    {
                         StockExhaustedEvent();
                    }
               }
          }
          /// <summary>
          /// Reads and writes the base-class count directly, and Add grows it through this setter.
          /// </summary>
          public int CardCount
          {
               get
               {
                    return count;
               }
               set
               {
                    count = value;
               }
          }
          public bool Closed
          {
               get
               {
                    return closed;
               }
               set
               {
                    closed = value;
                    if (value == true)
                    {
                         StockClosedEvent();
                    }
               }
          }
          /// <summary>
          /// This card is visible to all
          /// the players on the table
          /// </summary>
          public Card VisibleCard
          {
               get
               {
                    return visibleCard;
               }
               set
               {
                    visibleCard = value;
               }
          }

          #endregion

          #region Public Methods

          public Card ReturnNext()
          {
               // Returns a Clone of the top card taken before it is removed. If count is zero
               // afterwards, setting Exhausted raises its event.
               Card card = (Card)this[count - 1].Clone();
               Remove(count - 1);
               if (count == 0)
                    Exhausted = true;
               return card;
          }
          public void Add(Card card)
          {
               // Incrementing first makes the first card go to slot 9 and the tenth to slot 0.
               CardCount += 1;
               this[10 - count] = card;
          }
          /// <summary>
          /// Lists Paths from the highest occupied slot down to 0, in draw order, and drops the
          /// final comma. Three cards in slots 2, 1 and 0 give "p2,p1,p0", and an empty stock gives
          /// an empty string.
          /// </summary>
          internal string BuildStockCards()
          {
               string sCards = "";
               for (int counter = (count - 1); counter > -1; counter--)
               {
                    sCards = sCards + cards[counter].Path + ",";
               }
               if (sCards.Length > 0)
                    sCards = sCards.Substring(0, sCards.Length - 1);
               return sCards;
          }

          #endregion
     }
}
