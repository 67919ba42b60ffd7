/*
 * Suits, game modes and ranks whose integer values Tricks adds up as card points.
 */
namespace SchnapsLibrary
{
	public enum Rank
	{
		Decko = 2,
		Baba = 3,
		Kralj = 4,
		Desetka = 10,
		As = 11
	}
	public enum Suit
	{
		Herc,
		Kara,
		Pik,
		Tref
	}
	public enum Mode
	{
		HvsH,
		HvsHBT,
		HvsC
	}
}
