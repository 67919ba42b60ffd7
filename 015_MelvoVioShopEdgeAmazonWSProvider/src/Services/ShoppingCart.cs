using System;

namespace MelvoVio.ShopEdge.AmazonWSProvider.Services
{
    /// <summary>
    ///     This class creates a shopping cart and transfers the contents 
    ///     of the client side cart to the server side cart for checkout
    /// </summary>
    public class ShoppingCart
    {
        public string AmazonId              {set { amazonId             = value;}}
        public string SubscriptionID        {set { subscriptionID       = value;}}

        private string                      amazonId                    = string.Empty;
        private string                      subscriptionID              = string.Empty;

        /// <summary>
        /// One service instance is made per cart object, and its URL is refreshed before each call.
        /// </summary>
        private AWSECommerceService          amazonWebService            = new AWSECommerceService();

        public ShoppingCart() {}

        /// <summary>
        ///     Creates a shopping cart with the given amazonProductIDs and returns the CartId and
        ///     HMAC required to access the created cart
        /// </summary>
        /// <param name="amazonProductIds">
        ///     an array of amazonProductIds for the products to be added to the shopping cart
        /// </param>
        public Cart CreateCart(string[] amazonProductIds)
        {
            Cart returnCart   = null;
            try
            {
                CartCreate cartCreateMessage      = new CartCreate();
                cartCreateMessage.AssociateTag    = amazonId;
                cartCreateMessage.SubscriptionId  = subscriptionID;
                cartCreateMessage.Request         = new CartCreateRequest[1];
                cartCreateMessage.Request[0]      = new CartCreateRequest();
                // MergeCart "True" is sent as a string, the form the request type takes.
                cartCreateMessage.Request[0].MergeCart   = "True";
                // An empty id array sends a cart with no items; a null array throws, and the
                // exception goes to the caller.
                cartCreateMessage.Request[0].Items       = new CartCreateRequestItem[amazonProductIds.Length];

                for(int i=0; i<amazonProductIds.Length; i++)
                {
                    cartCreateMessage.Request[0].Items[i]           = new  CartCreateRequestItem();
                    cartCreateMessage.Request[0].Items[i].ASIN      = amazonProductIds[i];
                    // Every product is added with quantity 1; a repeated id in the array becomes a
                    // separate entry.
                    cartCreateMessage.Request[0].Items[i].Quantity  = "1";
                }
                amazonWebService.Url              = ServicePreferences.ServiceUrl;
                CartCreateResponse cartCreateResponse = amazonWebService.CartCreate(cartCreateMessage);
                // Only the first cart in the response is returned; it carries the cart id and HMAC
                // needed to modify the cart later.
                returnCart  = cartCreateResponse.Cart[0];
            }//try
            catch(System.Net.WebException we)
            { throw we; }
            catch(Exception ex)
            { throw ex; }
            return returnCart;
        }//CreateCart

        /// <summary>
        ///     Transfers a client side cart from the cookies to a server side cart for the purpose
        ///     of checkout at the shop
        /// </summary>
        /// <param name="cartID">Id of the shopping cart</param>
        /// <param name="hmac">hmac of the shopping cart (gives us the security to access the cart)</param>
        /// <param name="cartItemIDs">An array of carts item ids, these must be transfer from the client to the server for checkout</param>
        /// <returns>
        ///     returns a boolean value to confirm if the items were transfered to the server side cart
        ///     or not
        /// </returns>
        public bool TransferCartToServer(string cartID, 
            string hmac, 
            string[] cartItemIDs)
        {
            try
            {
                CartModify cartModifyMessage            = new CartModify();
                cartModifyMessage.AssociateTag          = amazonId;
                cartModifyMessage.SubscriptionId        = subscriptionID;
                cartModifyMessage.Request               = new CartModifyRequest[1];
                cartModifyMessage.Request[0]            = new CartModifyRequest();
                cartModifyMessage.Request[0].CartId     = cartID;
                cartModifyMessage.Request[0].HMAC       = hmac;
                // The cart id and HMAC must both come from the cart returned by CreateCart.
                cartModifyMessage.Request[0].Items      = new CartModifyRequestItem[cartItemIDs.Length];
                for(int i=0; i<cartItemIDs.Length; i++)
                {
                    cartModifyMessage.Request[0].Items[i]           = new CartModifyRequestItem();
                    cartModifyMessage.Request[0].Items[i].CartItemId= cartItemIDs[i];
                    // Each listed cart item is moved to the active cart; ActionSpecified makes the
                    // serializer include the action.
                    cartModifyMessage.Request[0].Items[i].Action    = CartModifyRequestItemAction.MoveToCart;
                    cartModifyMessage.Request[0].Items[i].ActionSpecified  = true;
                }
                cartModifyMessage.Request[0].MergeCart  = "True";
                amazonWebService.Url                    = ServicePreferences.ServiceUrl;
                CartModifyResponse cartModifyResponse   = amazonWebService.CartModify(cartModifyMessage);
                // Success means the server returned no request errors; web and other exceptions
                // are rethrown to the caller.
                if (cartModifyResponse.Cart[0].Request.Errors == null)
                    return true;
                else
                    return false;
            }//try
            catch (System.Net.WebException we)
            { throw we; }
            catch (Exception ex)
            { throw ex; }

        }//TransferCartToServer
    }//class
}//namespace
