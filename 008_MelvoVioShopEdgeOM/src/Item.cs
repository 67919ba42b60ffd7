/*
 * Abstract base for a product item carrying an id, price, list price, title, review and product
 * group. Every property is a plain getter and setter with no checks, so values, including null,
 * are stored as given. Prices are strings, so any formatting is whatever the caller set.
 */
namespace MelvoVio.ShopEdge.OM
{
	public abstract class Item : IItem
	{
		private string amazonProductId;
		private string price;
		private string listPrice;
		private string title;
		private Review review;
		private string productGroup;
		
		public string AmazonProductId
		{
			get
			{
				return amazonProductId;
			}
			set
			{
				amazonProductId = value;
			}							
		}
         
		public string Price
		{
			get
			{
				return price;
			}
			set
			{
				price = value;
			}							
		}

		public string ListPrice
		{
			get
			{
				return listPrice;
			}
			set
			{
				listPrice = value;
			}							
		}

		public string Title
		{
			get
			{
				return title;
			}
			set
			{
				title = value;
			}							
		}
     
		public Review Review
		{
			get
			{
				return review;
			}
			set
			{
				review = value;
			}							
		}

		public string ProductGroup
		{
			get
			{
				return productGroup;
			}
			set
			{
				productGroup = value;
			}							
		}
	}
}
