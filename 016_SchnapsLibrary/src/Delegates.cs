/*
 * Declares the delegate signatures for the library's callbacks. PlayerEventArgs and GameEvent back
 * the Player, Stock and Table events, and none of them return a value.
 */
namespace SchnapsLibrary
{
	public delegate void RemoteEvent(string message);
	public delegate void GameEventArgs(Player p1, Player p2);
	public delegate void CardsEventArgs(Player p, Card[] c);
	public delegate void PlayerEvent();
	public delegate void PlayerEventArgs(Player p);
	public delegate void ConfigEvent();
	public delegate void ConfigEventArgs(string oldBack);
	public delegate void GameEvent();
	
}
