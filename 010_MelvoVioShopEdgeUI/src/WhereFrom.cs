namespace MelvoVio.ShopEdge.UI
{
	/// <summary>
	/// Which window opened the current one, so Back can return there.
	/// </summary>
	public enum WhereFrom 
	{
		None, 
		Search, 
		SearchResults, 
		ItemDetails, 
		ItemReview, 
		ShoppingCart,
		UpdateCartItem
	};                      // determines which window launched which window

}
