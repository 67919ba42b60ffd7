/*
 * Pairs a product name with its key for display in UI lists.
 */
namespace MelvoVio.ShopEdge.UI
{
	/// <summary>
	/// Summary description for UIProduct.
	/// </summary>
	public class UIProduct
	{
		string productName;
		string productKey; 
		
		public string ProductName
		{
			get { return productName; }
			set { productName= value; }
		}

		public string ProductKey
		{
			get { return productKey; }
			set { productKey= value; }
		}		

		public UIProduct()
		{
		}

		/// <summary>
		/// List controls show the product name; a null name makes the text null.
		/// </summary>
		public override string ToString()
		{
			return ProductName;
		}
	}
}
