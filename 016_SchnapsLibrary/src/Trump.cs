/*
 * An empty CardBase subtype; Player reads its CardSuit as the trump suit.
 */
namespace SchnapsLibrary
{
     public class Trump : CardBase
     {
     }
}
