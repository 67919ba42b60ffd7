/*
 * Base for card collections: the indexer reads and writes array slots directly, and Remove empties
 * a slot with a new Card and decrements count.
 */
namespace SchnapsLibrary
{
    public class CardCollectionBase
    {
        protected Card[] cards;
        protected int count = 0;
        
        public CardCollectionBase()
        {

        }

        public Card this[int index]
        {
            get
            {
                return cards[index];
            }
            set { cards[index] = value; }
        }

        protected void Remove(int cardNumber)
        {
            this[cardNumber] = new Card();
            count--;
        }
    }
}
