/*
 * Keeps a shared list of UIProduct entries copied from Products.ProductList, filled once by the
 * static constructor.
 */
using System.Collections;
using MelvoVio.ShopEdge.OM;

namespace MelvoVio.ShopEdge.UI
{
	/// <summary>
	/// Summary description for UIProducts.
	/// </summary>
	public class UIProducts
	{
		private static ArrayList uiProductList;

		public static ArrayList ProductList
		{ 
			get { return uiProductList; }
		}

		/// <summary>
		/// Runs on first access to UIProducts, so Products.ProductList must be filled before then.
		/// Products loaded later are not picked up here.
		/// </summary>
		static UIProducts()
		{
			uiProductList = new ArrayList();

			UIProduct uiProduct;
			foreach (ProductType product in Products.ProductList)
			{
				uiProduct = new UIProduct();
				uiProduct.ProductName = product.Name;
				uiProduct.ProductKey = product.Key;
				uiProductList.Add(uiProduct);
				uiProduct = null;
			}
		}

        /// <summary>
        /// Appends without clearing the list. Entries from the static constructor or an earlier
        /// call stay, and each call adds one more entry per product type.
        /// </summary>
        public static void CreateProductList()
        {
            UIProduct uiProduct;
            foreach (ProductType product in Products.ProductList)
            {
                uiProduct = new UIProduct();
                uiProduct.ProductName = product.Name;
                uiProduct.ProductKey = product.Key;
                uiProductList.Add(uiProduct);
                uiProduct = null;
            }
        }
	}
}
