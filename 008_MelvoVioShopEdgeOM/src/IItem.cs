/*
 * Contract for a product's identifier, prices, title, product group and review.
 */
namespace MelvoVio.ShopEdge.OM
{
	public interface IItem
	{
		string AmazonProductId{get; set;}
		
		string Price{get; set;}
		
		string ListPrice{get; set;}
				
		string Title{get; set;}
		
		Review Review{get; set;}
		
		string ProductGroup{get; set;}
	}
}
