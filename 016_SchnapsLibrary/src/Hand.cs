/*
 * Holds up to five cards, packed at the front of the slot array and sorted by suit, then by
 * descending rank within each suit. Add and Throw keep per-suit statistics (count, presence and
 * top rank) in step with the cards. Throw also closes the gap left by the removed card before
 * sorting again. Clone copies the cards and the statistics into a separate Hand.
 */
using System;

namespace SchnapsLibrary
{
    public class Hand : CardCollectionBase, ICloneable
    {
        /// <summary>
        /// Per-suit statistics kept by UpdateStatistic on every Add and Throw; Clone copies them.
        /// </summary>
        internal bool hasPik = false;
        internal bool hasHerc = false;
        internal bool hasKara = false;
        internal bool hasTref = false;
        internal int countPik = 0;
        internal int countHerc = 0;
        internal int countKara = 0;
        internal int countTref = 0;
        /// <summary>
        /// Decko is the starting top rank, and the value restored when a suit's count drops to
        /// zero.
        /// </summary>
        internal Rank topPik = Rank.Decko;
        internal Rank topHerc = Rank.Decko;
        internal Rank topKara = Rank.Decko;
        internal Rank topTref = Rank.Decko;

        public Hand()
        {
            cards = new Card[5];
        }

        public int CardCount
        {
            get { return count; }
            set { count = value; }
        }

        public void Add(Card card)
        {
            // The card goes into the first slot past the current cards, and Sort then moves it
            // into place.
            CardCount += 1;
            this[CardCount - 1] = card;
            UpdateStatistic(card, true);
            Sort();
        }

        /// <summary>
        /// On removal, the top rank changes only when the suit's count reaches zero, falling back
        /// to Decko; a nonzero count keeps the earlier top.
        /// </summary>
        private void UpdateStatistic(Card card, bool add)
        {
            switch (card.CardSuit)
            {
                case Suit.Herc:
                        countHerc = add ? ++countHerc : --countHerc;
                        hasHerc = countHerc > 0;
                        topHerc = (hasHerc) ? ((byte)card.CardRank > (byte)topHerc) ? card.CardRank : topHerc : Rank.Decko;
                    break;
                case Suit.Kara:
                        countKara = add ? ++countKara : --countKara;
                        hasKara = countKara > 0;
                        topKara = (hasKara) ? ((byte)card.CardRank > (byte)topKara) ? card.CardRank : topKara : Rank.Decko;
                    break;
                case Suit.Pik:
                        countPik = add ? ++countPik : --countPik;
                        hasPik = countPik > 0;
                        topPik = (hasPik) ? ((byte)card.CardRank > (byte)topPik) ? card.CardRank : topPik : Rank.Decko;
                    break;
                case Suit.Tref:
                        countTref = add ? ++countTref : --countTref;
                        hasTref = countTref > 0;
                        topTref = (hasTref) ? ((byte)card.CardRank > (byte)topTref) ? card.CardRank : topTref : Rank.Decko;
                    break;
            }
        }

        /// <summary>
        /// Moves the last non-empty card into the first empty slot before it, and does this only
        /// once, since one Throw leaves at most one gap. Example: A, empty, C, D, empty becomes A,
        /// D, C, empty, empty.
        /// </summary>
        private void Shifter()
        {
            int stopShift = 0;
            for (int i = 4; i > -1; i--)
                if (this[i].Path != "")
                {
                    stopShift = i;
                    break;
                }

            for (int i = 0; i < CardCount; i++)
                if (this[i].Path == "" && i < stopShift)
                {
                    this[i] = this[stopShift];
                    this[stopShift] = new Card();
                    break;
                }
        }
        public Card Throw(int cardNumber)
        {
            // The card is cloned before its slot is emptied, so the returned card stays intact.
            Card retCard = (Card)this[cardNumber].Clone();
            UpdateStatistic(this[cardNumber], false);
            Remove(cardNumber);

            if (CardCount > 0)
            {
                // With one card left, moving it to slot 0 is enough; otherwise Sort restores the
                // order after the move.
                if (CardCount == 1)
                    Shifter();
                else
                {
                    Shifter();
                    Sort();
                }
            }
            return retCard;
        }

        /// <summary>
        /// Two bubble sorts over the first CardCount slots: first by suit value ascending, then
        /// adjacent cards of the same suit by rank descending, which keeps the suit groups
        /// together. Both rely on the cards being packed at the front.
        /// </summary>
        private void Sort()
        {
            Card swapCard = new Card();
            bool sorted = false;
            while (!sorted)
            {
                sorted = true;
                for (int j = 0; j < CardCount - 1; j++)
                    if ((byte)this[j].CardSuit > (byte)this[j + 1].CardSuit)
                    {
                        swapCard = this[j];
                        this[j] = this[j + 1];
                        this[j + 1] = swapCard;
                        sorted = false;
                    }
            }
            sorted = false;
            while (!sorted)
            {
                sorted = true;
                for (int j = 0; j < CardCount - 1; j++)
                {
                    if ((byte)this[j].CardRank < (byte)this[j + 1].CardRank && this[j].CardSuit == this[j + 1].CardSuit)
                    {
                        swapCard = this[j];
                        this[j] = this[j + 1];
                        this[j + 1] = swapCard;
                        sorted = false;
                    }
                }
            }
        }
        /// <summary>
        /// Copies each card and the suit statistics. The unlock loop clears Locked only on the
        /// copies, not on the cards in this hand.
        /// </summary>
        public object Clone()
        {
            Hand retCards = new Hand();
            retCards.cards = (Card[])this.cards.Clone();
            retCards.count = count;
            retCards.hasPik = hasPik;
            retCards.hasHerc = hasHerc;
            retCards.hasKara = hasKara;
            retCards.hasTref = hasTref;
            retCards.countPik = countPik;
            retCards.countHerc = countHerc;
            retCards.countKara = countKara;
            retCards.countTref = countTref;
            retCards.topPik = topPik;
            retCards.topHerc = topHerc;
            retCards.topKara = topKara;
            retCards.topTref = topTref;
            for (int i = 0; i < 5; i++)
            {
                retCards[i] = (Card)this[i].Clone();
                retCards[i].Locked = false;
            }
            return retCards;
        }
    }
}
