/*
 * Fetches customer reviews for one product asynchronously through the AWSECommerceService proxy
 * and reports the outcome through events instead of return values. GetReviews builds an ItemLookup
 * with the "Reviews" response group and the current review page, sets the abort flag to "false"
 * and starts BeginItemLookup. ItemLookupAsyncCallback ends the call and raises DataAvailable with
 * the first item's reviews, or routes failures to OnWebException or OnException. AbortSearch sets
 * the shared isAborted string to "true" and aborts the proxy, so a callback that arrives later
 * does nothing.
 */
using System;
using System.Net;
using System.Web;
using System.Web.Services;
using System.Web.Services.Protocols;

namespace MelvoVio.ShopEdge.AmazonWSProvider.Services
{
    /// <Summary>
    ///     Summary description for ItemReview
    /// </Summary>
    public class ItemReview
    {
        /// <summary>
        /// Write-only; the value is sent as ReviewPage on the next GetReviews call, and "1" asks
        /// for the first page of reviews.
        /// </summary>
        public string   ReviewPage          { set { reviewPage = value; } }
        public string   SubscriptionID      { set { subscriptionID = value; } }
        public string   AmazonId            { set {amazonId = value; } }

        /// <summary>
        /// Delegates for delegating events
        /// </summary>
        public delegate void DataAvailableEventHandler(CustomerReviews customerReviews);
        public delegate void WebExceptionEventHandler(WebException webException);
        public delegate void ExceptionEventHandler(Exception exception);
        
        /// <summary>
        /// Declaration of events to which the web methods can be signed up to
        /// </summary>
        public event DataAvailableEventHandler DataAvailable;
        public event WebExceptionEventHandler OnWebException;
        public event ExceptionEventHandler OnException;


        private string						reviewPage = "1";
        private AWSECommerceService			awseCommerceService = null;
        /// <summary>
        /// Holds "" before any lookup, "false" while a lookup is active and "true" after
        /// AbortSearch; the callback acts only on "false".
        /// </summary>
        private string						isAborted = "";
        private string						subscriptionID = null;
        private string						amazonId = null;

        public ItemReview() {}

        /// <Summary>
        ///     gets reviews of the item with given amazon Product ID.
        /// </Summary>
        public void GetReviews(string amazonProductId)
        {
            // The proxy is created on the first call and reused afterwards, and AbortSearch uses
            // this same instance, so GetReviews must run before AbortSearch.
            if (awseCommerceService == null)
                awseCommerceService = new AWSECommerceService();
            try
            {
                ItemLookup itemLookup       = new ItemLookup();
                itemLookup.SubscriptionId   = subscriptionID;
                itemLookup.AssociateTag     = amazonId;

                ItemLookupRequest itemLookupRequest = new ItemLookupRequest();
                itemLookupRequest.ItemId            = new string[]{amazonProductId};
                itemLookupRequest.ResponseGroup     = new string[] {"Reviews"};
                itemLookupRequest.ReviewPage        = reviewPage;

                itemLookup.Request = new ItemLookupRequest[]{itemLookupRequest};


                // Reset before the request starts so that a callback is not skipped because of an
                // earlier abort.
                lock(isAborted){
                    isAborted = "false";
                }

                // The URL is read on every call, so a Locale change in ServicePreferences applies
                // to the next lookup.
                awseCommerceService.Url = ServicePreferences.ServiceUrl;
                // The proxy is passed as the async state so that the callback can call
                // EndItemLookup on the same instance.
                awseCommerceService.BeginItemLookup(itemLookup, new AsyncCallback(ItemLookupAsyncCallback), awseCommerceService);
            }//try
            catch (Exception ex)
            {
                // Errors while building or starting the request are reported only through
                // OnException and are not thrown; with no handler they are dropped.
                if (OnException != null)
                    OnException(ex);
            }//catch
        }//GetReviews

        /// <Summary>
        ///     aborts search
        /// </Summary>
        public void AbortSearch()
        {
            lock(isAborted){
                isAborted = "true";
            }
            awseCommerceService.Abort();
        }//AbortSearch

        /// <Summary>
        ///     this is the callback function that is called when the item lookup web method returns back to the client
        /// </Summary>
        private void ItemLookupAsyncCallback(IAsyncResult asyncResult)
        {
            lock(isAborted){
                // Results that arrive after AbortSearch are discarded without raising any event.
                if(isAborted.Equals("false")) {
                    try
                    {
                        AWSECommerceService aSyncCommerceService    = ((AWSECommerceService) asyncResult.AsyncState);
                        // EndItemLookup rethrows a failure of the call, such as a WebException,
                        // which the handlers below route to the matching event.
                        ItemLookupResponse itemLookupResponse       = aSyncCommerceService.EndItemLookup(asyncResult);
                        // Only the first item of the first Items group is reported, matching the
                        // single ItemId sent; an empty response throws and goes to OnException.
                        DataAvailable	 (		itemLookupResponse.Items[0].Item[0].CustomerReviews);
                    }//try
                    catch (WebException webException) {
                        if (OnWebException != null) 
                            OnWebException(webException);
                    } //catch
                    catch (Exception exception) {
                        if (OnException != null) 
                            OnException		(exception);
                    } //catch
                }//if
            }//lock
        }//ItemLookupAsyncCallback
    }//class
}//namespace
