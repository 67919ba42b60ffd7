/*
 * Holds a card's suit and rank behind plain get/set properties, which Card builds on.
 */
namespace SchnapsLibrary
{
    public class CardBase
    {
        private Suit cardSuit;
        private Rank cardRank;

        public CardBase()
        {
        }

        public Suit CardSuit
        {
            get { return cardSuit; }
            set { cardSuit = value; }
        }

        public Rank CardRank
        {
            get { return cardRank; }
            set { cardRank = value; }
        }
    }
}
