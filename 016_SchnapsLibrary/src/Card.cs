/*
 * Extends CardBase with a Path and a Locked flag, and Clone copies all four values into a new
 * Card.
 */
using System;

namespace SchnapsLibrary
{
    public class Card:CardBase, ICloneable
    {
        private bool locked = true;
        /// <summary>
        /// An empty Path marks an empty slot; CardCollectionBase.Remove stores a new Card, and
        /// Computer skips such slots.
        /// </summary>
        private string path = "";


        public Card()
        {
        }

        public bool Locked
        {
            get { return locked; }
            set { locked = value; } 
        }

        public string Path
        {
            get { return path; } 
            set { path = value; }
        }

        #region ICloneable Members

        public object Clone()
        {
            Card c = new Card();
            c.path = this.path;
            c.CardRank = CardRank;
            c.CardSuit = CardSuit;
            c.locked = this.locked;

            return c;
        }

        #endregion
    }
}
