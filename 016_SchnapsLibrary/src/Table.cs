/*
 * Holds the two cards on the table, the one led and the reply, and resets them between tricks.
 * ClearTabel puts fresh empty cards in both places and notifies subscribers through TableCleard.
 */
namespace SchnapsLibrary
{
     public class Table
     {
          #region Variable Declaration

          //Private Members
          private Card firstCard = new Card();
          private Card secondCard = new Card();
          //Events
          private GameEvent TableCleardEvent;

          #endregion

          #region Event Declaration

          public event GameEvent TableCleard
          {
               add
               {
                    TableCleardEvent += value;
               }
               remove
               {
                    TableCleardEvent -= value;
               }
          }

          #endregion

          #region Nested Public Properties

          /// <summary>
          /// A plain property; the class does not check which card was led or whether both are set,
          /// so callers decide when a trick is complete.
          /// </summary>
          public Card FirstCard
          {
               get
               {
                    return firstCard;
               }
               set
               {
                    firstCard = value;
               }
          }
          public Card SecondCard
          {
               get
               {
                    return secondCard;
               }
               set
               {
                    secondCard = value;
               }
          }

          #endregion

          #region Nested Public Event Functions

          /// <summary>
          /// This function clears the table
          /// </summary>
          public void ClearTabel()
          {
               // Fresh empty cards replace those played; TableCleard is raised only when
               // a handler has subscribed.
               firstCard = new Card();
               secondCard = new Card();
               if (TableCleardEvent != null)
                    TableCleardEvent();
          }

          #endregion
     }
}
