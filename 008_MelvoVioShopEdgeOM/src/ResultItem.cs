/*
 * Search-result product that extends Item with display details: rating, availability, images,
 * lowest new price and the info fields for its product group. Query.BuildSearchResults fills it,
 * writing NA where a price or availability is missing, and ShoppingCart.AddItem copies only the
 * shared Item fields into a new CartItem.
 */
namespace MelvoVio.ShopEdge.OM
{
	public class ResultItem : Item
	{
		#region Constructors
		public ResultItem() {}
		#endregion

		#region Properties
		public decimal AverageRating
		{
			get
			{
				return averageRating;
			}
			set
			{
				averageRating = value;
			}
		}

		public string Availability
		{
			get
			{
				return availability;
			}
			set
			{
				availability = value;
			}
		}

		public string ImageURLSmall
		{
			get
			{
				return imageURLSmall;
			}
			set
			{
				imageURLSmall = value;
			}
		}

		public string ImageURLLarge
		{
			get
			{
				return imageURLLarge;
			}
			set
			{
				imageURLLarge = value;
			}
		}

		public InfoFieldList InfoFieldList
		{
			get
			{
				return infoFieldList;
			}
			set
			{
				infoFieldList = value;
			}
		}

		public string LowestNewPrice
		{
			get
			{
				return lowestNewPrice;
			}
			set
			{
				lowestNewPrice = value;
			}
		}
		#endregion

		#region Members
		private decimal averageRating;
		private string availability;
		private string imageURLSmall;
		private string imageURLLarge;
		private InfoFieldList infoFieldList;
		private string lowestNewPrice;
		#endregion
	}
}
