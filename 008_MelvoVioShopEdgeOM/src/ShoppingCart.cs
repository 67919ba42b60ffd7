/*
 * Keeps the local shopping cart and synchronises it with the remote cart service. Items come from
 * search results through AddItem and are removed or cleared locally, and each change updates
 * Config.ShoppingCartItemCount. CreateCart sends the product identifiers to the service, replaces
 * the local list with the server's cart and saved-for-later items, and stores the cart id, hmac
 * and purchase URL that TransferCart and PocketPurchaseURL later need. GetCartTotalPrice sums the
 * formatted prices for the current locale.
 */
using System;
using MelvoVio.ShopEdge.AmazonWSProvider;
using MelvoVio.ShopEdge.AmazonWSProvider.Services;

namespace MelvoVio.ShopEdge.OM
{
	public class ShoppingCart
	{
		#region Constructors
		public ShoppingCart() {}
		#endregion
		
		#region Properties
		private string cartID;

		/// <summary>
		/// Set by CreateCart; PocketPurchaseURL and TransferCart both need it.
		/// </summary>
		private string hmac;

		public string PocketPurchaseURL 
		{
			get 
			{
				// Percent-encodes each plus sign as %2B so it survives in the query string,
				// turning a+b into a%2Bb; the encoded text is written back to hmac, so later
				// reads, TransferCart included, get the encoded form.
				for (int i=0; i<hmac.Length; i++)
				{
					if (hmac[i] == '+')
					{
						hmac = hmac.Remove(i, 1);
						hmac = hmac.Insert(i, "%2B");
					}
				}

				// Builds the purchase address from the cart id, the encoded hmac and the
				// configured identifiers.
				string pocketPurchaseURL = "https://www.amazon.com/o/dt/upda-1.0-pocketpc/shopping-basket?is-secure=true&cart-id=" + cartID + "&associate-id=" + Config.AmazonId + "&hmac=" + hmac + "&SubscriptionId=" + Config.SubscriptionID + "&MergeCart=True/next-page=aa/upda/aws-merge.htm";

				return pocketPurchaseURL;
			}
			set
			{
				// Assigning this property sets purchaseURL, which PurchaseURL returns; the getter
				// above does not read it.
				purchaseURL = value;
			}
		}

		private string purchaseURL;
		
		public string PurchaseURL 
		{
			get 
			{
				return purchaseURL;
			}
			set
			{
				purchaseURL = value;
			}
		}

		private CartItemList cartItems = new CartItemList();

		public CartItemList CartItems
		{
			get
			{
				return cartItems;
			}
			set
			{
				cartItems = value;
			}
		}

		/// <summary>
		/// Service-side cart client reused by CreateCart and TransferCart.
		/// </summary>
		private MelvoVio.ShopEdge.AmazonWSProvider.Services.ShoppingCart shoppingCart = new MelvoVio.ShopEdge.AmazonWSProvider.Services.ShoppingCart();
		
		/// <summary>
		/// Null after AddItem or a successful transfer, empty or the first service error after
		/// CreateCart, and a fixed message after a failed transfer.
		/// </summary>
		private string errorMessage = string.Empty;
		
		public string ErrorMessage
		{
			get
			{
				return errorMessage;
			}
		}
		#endregion

		#region Public Methods

		public void AddItem(ResultItem resultItemToBeAdded)
		{
			CartItem cartItem = new CartItem();

			// AddItem never adds a second line for a product id that is already in the cart.
			foreach(CartItem tempCartItem in cartItems)
			{
				if(tempCartItem.AmazonProductId.Equals(resultItemToBeAdded.AmazonProductId))
				{
					return;
				}
			}

			cartItem.AmazonProductId = resultItemToBeAdded.AmazonProductId;
			cartItem.ProductGroup = resultItemToBeAdded.ProductGroup;
			cartItem.ListPrice = resultItemToBeAdded.ListPrice;
			// A missing price is stored as empty text, which GetCartTotalPrice skips.
			if (resultItemToBeAdded.Price != null)
			{
				cartItem.Price = resultItemToBeAdded.Price;
			}
			else
			{
				cartItem.Price = string.Empty;
			}
			cartItem.Title = resultItemToBeAdded.Title;
			cartItems.Add(cartItem);
			Config.ShoppingCartItemCount = cartItems.Count;
			errorMessage = null;
		}

		public void RemoveItem(int cartItemIndex)
		{
			cartItems.RemoveAt(cartItemIndex);
			Config.ShoppingCartItemCount = cartItems.Count;
		}

		public void ClearCart()
		{
			if (cartItems != null)
			{
				cartItems.Clear();
			}
			Config.ShoppingCartItemCount = 0;
		}

		public string GetCartTotalPrice()
		{
			double cartTotalPrice = 0.0;
			// The currency prefix is stripped before parsing: one character such as $, or four for
			// the ca locale; NA and empty prices fail to parse and are skipped.
			foreach (CartItem cartItem in cartItems)
			{
				if (cartItem.Price != null)
				{
					try
					{
						if (Config.CurrentLocale.Equals("ca"))
						{
							cartTotalPrice += Convert.ToDouble(cartItem.Price.Substring(4));
						}
						else
						{
							cartTotalPrice += Convert.ToDouble(cartItem.Price.Substring(1));
						}
					}
					catch (FormatException) 
					{
						// Since the price would be "NA" for some products,
						// Do nothing for such a case
					}
					catch (ArgumentOutOfRangeException)
					{
						// Empty or too short price, nothing to add
					}
				}
			}
			
			string cartTotalPriceString = null;

			switch (Config.CurrentLocale)
			{
				case "us":
					cartTotalPriceString = "$" + cartTotalPrice.ToString();
					break;

				case "uk":
					cartTotalPriceString = "£" + cartTotalPrice.ToString();
					break;
					
				case "ca":
					cartTotalPriceString = "CDN$ " + cartTotalPrice.ToString();
					break;
			}

			// Pads to two decimals, so 12 becomes $12.00 and 12.5 becomes $12.50; two or more
			// decimals are left as they are.
			if (cartTotalPriceString.IndexOf('.') == -1)
			{
				cartTotalPriceString += ".00";
			}
			else
			{
				string[] tempSeparated = cartTotalPriceString.Split(new Char[] { '.' });
				if(tempSeparated[1].Length == 1)
					cartTotalPriceString += "0";
			}

			return cartTotalPriceString;
		}
		
		public void CreateCart()
		{
			//Setting the parameters
			shoppingCart.AmazonId = Config.AmazonId;
			shoppingCart.SubscriptionID = Config.SubscriptionID;

			// Only product ids are sent; the server's reply then replaces the local list.
			string[] items = new string[cartItems.Count];
			
			for (int i=0; i<cartItems.Count; i++)
			{
				items[i] = cartItems[i].AmazonProductId;
			}

			Cart cart = shoppingCart.CreateCart(items);
			
			SetLocalCartParameters(cart);
		}
		
		public void TransferCart()
		{
			//Setting the parameters
			shoppingCart.AmazonId = Config.AmazonId;
			shoppingCart.SubscriptionID = Config.SubscriptionID;

			// Cart item ids exist only on items loaded from the server, so TransferCart depends on
			// CreateCart having run first.
			string[] cartItemIDs = new string[CartItems.Count];
			
			for (int i=0; i<CartItems.Count; i++)
			{
				cartItemIDs[i] = CartItems[i].CartItemID;
			}

			bool cartTransferred = shoppingCart.TransferCartToServer(cartID, hmac, cartItemIDs);

			if (cartTransferred)
			{
				errorMessage = null;
				return;
			}
	
			errorMessage = "Amazon system is not available through this device at this time. Your shopping cart could not be transferred to Amazon. Please try after some time.";
		}
		#endregion

		#region Private Methods
		/// <summary>
		/// Does nothing when the service returned no cart, and a null purchase URL keeps the
		/// previous one.
		/// </summary>
		private void SetLocalCartParameters(Cart resultCart)
		{
			if (resultCart != null)
			{
				this.cartID = resultCart.CartId;
				this.hmac = resultCart.HMAC;
				if (resultCart.PurchaseURL != null)
				{
					this.purchaseURL = resultCart.PurchaseURL;
				}
				
				LoadCustomCartItemList(resultCart);

				// Only the first reported error is kept.
				if (resultCart.Request.Errors != null)
				{
					errorMessage = resultCart.Request.Errors[0].Message;
				}
				else
				{
					errorMessage = string.Empty;
				}
			}
		}

		private void LoadCustomCartItemList(Cart resultCart)
		{
			// Clearing first leaves the list holding just the server's cart items followed by its
			// saved-for-later items.
			cartItems.Clear();
			LoadCustomCartItemList(resultCart.CartItems);
			LoadCustomCartItemList(resultCart.SavedForLaterItems);
			Config.ShoppingCartItemCount = cartItems.Count;
		}

		/// <summary>
		/// The parameter hides the field of the same name, so the field is reached through this.
		/// </summary>
		private void LoadCustomCartItemList(MelvoVio.ShopEdge.AmazonWSProvider.CartItem[] cartItems)
		{
			if (cartItems != null)
			{
				foreach(MelvoVio.ShopEdge.AmazonWSProvider.CartItem xmlCartItem in cartItems)
				{
					CartItem cartItem = new CartItem();
					cartItem.AmazonProductId = xmlCartItem.ASIN;
					cartItem.CartItemID = xmlCartItem.CartItemId;
					cartItem.Price = xmlCartItem.Price.FormattedPrice;
					cartItem.Title = xmlCartItem.Title;
					this.cartItems.Add(cartItem);
				}
			}
		}
		#endregion
	}
}
