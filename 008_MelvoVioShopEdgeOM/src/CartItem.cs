/*
 * A cart line: Item's product fields plus the identifier the remote cart assigns.
 */
namespace MelvoVio.ShopEdge.OM
{
	public class CartItem : Item
	{
		#region Constructors
		public CartItem() {}
		#endregion

		#region Properties
		public string CartItemID
		{
			set
			{
				cartItemID = value;
			}
			get
			{
				return cartItemID;
			}
		}
		#endregion

		#region Members
		private string cartItemID;
		#endregion
	}
}
