using System;
using System.Web;
using System.Web.Services;
using System.Net;
using System.Collections;
using System.Reflection;
using System.Web.Services.Protocols;
using MelvoVio.ShopEdge.AmazonWSProvider.OM;

namespace MelvoVio.ShopEdge.AmazonWSProvider.Services
{
    /// <Summary>
    ///     This is the Search class for Amazon Web services
    /// </Summary>
    public class SearchService 
    {
        public string SearchIndex			{set { searchIndex			= value;}}				
        public string ItemPage				{set { itemPage				= value;}}
        public string Sort					{set { sort					= value;}}
        public bool   SearchSimilarItems	{set { searchSimilarItems	= value;}}
        public string SubscriptionID		{set { subscriptionID		= value;}}
        public string AmazonId				{set { amazonId				= value;}}

        /// <summary>
        /// Delegates for delegating events
        /// </summary>
        public delegate void DataAvailableEventHandler(ItemResponse itemResponse);
        public delegate void WebExceptionEventHandler(WebException webException);
        public delegate void ExceptionEventHandler(Exception exception);
        
        /// <summary>
        /// Declaration of events to which the web methods can be signed up to
        /// </summary>
        public event DataAvailableEventHandler DataAvailable;
        public event WebExceptionEventHandler  OnWebException;
        public event ExceptionEventHandler     OnException;


        /// <summary>
        /// Values set through the properties persist across searches, unlike the search fields,
        /// which are cleared after each keyword search or lookup.
        /// </summary>
        private string              searchIndex			= string.Empty;         //the search index e.g. books, music, dvd etc.
        private string              itemPage			= "1";                  //the item page variable used for paging results (1 means the first page).
        private string              sort				= string.Empty;         //the sorting method 
        private bool                searchSimilarItems	= false;                //do we search for similar items or not
        private Hashtable           searchFieldList		= null;                 //a list for holding the serach keywords.
        private ArrayList           directSearchList	= null;                 //list for holding the search keywords.
        private ItemResponse		itemResponse		= null;					//the outcome of a search request, holds the Amazon product details
        private string              subscriptionID		= null;
        private string              amazonId			= null;
        private AWSECommerceService	amazonWebService	= null;
        private string              isAborted			= string.Empty;         //check against a flag for aborting/not aborting a web method, that s being executed.


        public SearchService() {}

        /// <summary>
        ///     Add a keyword for searching
        /// </summary>
        /// <param name="searchKey">the search keyword e.g. keywords</param>
        /// <param name="searchValue">the seach value e.g. microsoft</param>
        /// <param name="directSearch">direct search means there s need to build the search parameters, just lookup using the key value arguments provided</param>
        public void AddSearchField(string searchKey, string searchValue, bool directSearch)
        {
            try
            {
                if (searchFieldList == null) searchFieldList = new Hashtable();
                // An "asin" key in any letter case is stored as "ItemId", the key read by the
                // lookup methods.
                if(searchKey.ToLower().Equals("asin")) {
                    searchKey = "ItemId";
                }
                // Hashtable.Add throws on a duplicate key; that exception is swallowed, so the
                // first value for a key is kept.
                searchFieldList.Add(searchKey, searchValue);
                // A key marked direct makes Search run a lookup by id instead of a keyword search.
                if (directSearch)
                {
                    if (directSearchList == null) directSearchList = new ArrayList();
                    directSearchList.Add(searchKey);
                }
            }//try
            catch (Exception exception)
            {
            }
        }//AddSearchField

        /// <summary>
        ///     Search wishlist with given id.
        /// </summary>
        /// <param name="listId">id of the list,if empty based on the email查询</param>
        public string SearchWishList(string listId)
        {
            try
            {
                if (amazonWebService == null)
                    amazonWebService = new AWSECommerceService();
                amazonWebService.Url = ServicePreferences.ServiceUrl;
                // An empty list id makes the method look up the first wish list for the stored
                // e-mail, and that id is returned to the caller.
                if (listId.Equals(string.Empty)) 
                    listId = ListSearch();
                // The list contents come back later through DataAvailable; only the id is returned
                // here.
                ListLookup(listId);
                return listId;

            }//try
            catch (WebException webException) {
                OnWebException(webException);
            } //catch
            catch (Exception exception) {
                OnException(exception);
            }//catch
            // Reached only after an exception has been passed to the error events.
            return string.Empty;
        }//SearchWishList

        /// <summary>
        ///     the main search function to initiate the search
        /// </summary>
        public void Search() {
            try
            {
                if (amazonWebService == null)
                    amazonWebService = new AWSECommerceService();
                amazonWebService.Url = ServicePreferences.ServiceUrl;
                // Any direct key sends Search to a lookup; with none it runs a keyword search
                // built from the stored fields.
                if (directSearchList != null && directSearchList.Count != 0)
                {
                    if (searchSimilarItems)
                        LookupSimilarItem();
                    else
                        LookupItem();
                    searchFieldList = null; directSearchList = null; //ready for next search
                }//if
                else
                {
                    SearchItem();
                }//else
            }//try
            catch (Exception ex)
            {
                if (OnException != null)
                    OnException(ex);
                
            }//catch
        }//Search

        /// <summary>
        ///     Aborts the web method, if it is running
        /// </summary>
        public void AbortSearch() {
            try{
                // The flag is set before Abort so that a callback firing during the abort is
                // ignored.
                lock(isAborted) 	isAborted = "true"; 
                if(amazonWebService!=null) amazonWebService.Abort();
                // The instance is dropped so the next search creates a new one.
                amazonWebService = null;
            }//try
            catch(Exception ex){
            }//catch
        }//AbortSearch
    
        /// <summary>
        ///     builds search values in the search field with the form variable names
        /// </summary>
        private void BuildItemSearchRequest(ItemSearchRequest itemSearchRequest)
        {
            if (searchFieldList == null) return;
            // Each public field of the request whose name matches a stored key gets that key's
            // value, so keys must match the field names exactly.
            FieldInfo[] fieldInfoArray = itemSearchRequest.GetType().GetFields();
            foreach (FieldInfo fieldInfo in fieldInfoArray)
            {
                if (searchFieldList.Contains(fieldInfo.Name)) 
                    fieldInfo.SetValue(itemSearchRequest, searchFieldList[fieldInfo.Name]);
            }//foreach
            // Stored fields are cleared so that the next search starts with no keywords.
            searchFieldList = null; //ready for next search
        }//BuildItemSearchRequest

        /// <summary>
        ///     the basic search function used internally
        /// </summary>
        private void SearchItem()
        {
            ItemSearchRequest itemSearchRequest = new ItemSearchRequest();
            itemSearchRequest.Sort              = sort;
            itemSearchRequest.SearchIndex       = searchIndex;      
            itemSearchRequest.ItemPage          = itemPage;
            itemSearchRequest.ResponseGroup     = new string[]{"Small","Offers"}; //this is by default set
            BuildItemSearchRequest(itemSearchRequest);

            ItemSearch itemSearchMessage        = new ItemSearch();
            itemSearchMessage.AssociateTag      = amazonId;
            itemSearchMessage.SubscriptionId    = subscriptionID;
            itemSearchMessage.Request           = new ItemSearchRequest[]{itemSearchRequest};

            // The flag is reset just before the call starts, so a callback from an earlier aborted
            // call is not suppressed until this point.
            lock(isAborted) 	isAborted			= "false"; 
            amazonWebService.BeginItemSearch(itemSearchMessage, 
                new AsyncCallback(ItemSearchAsyncCallback), 
                amazonWebService);
        }//SearchItem
    
        /// <summary>
        ///     the item lookup function used internally to perform item lookup
        /// </summary>
        private void LookupItem()
        {
            ItemLookupRequest itemLookupRequest = new ItemLookupRequest();
            // A direct lookup reads the id stored under "ItemId", which AddSearchField also uses
            // for an "asin" key.
            itemLookupRequest.ItemId            = new string[]{System.Convert.ToString(searchFieldList["ItemId"])};
            itemLookupRequest.ResponseGroup     = new string[]{"Small","ItemAttributes","Images","OfferSummary","Reviews","Offers"}; //this is by default set

            ItemLookup itemLookup               = new ItemLookup();
            itemLookup.AssociateTag             = amazonId;
            itemLookup.SubscriptionId           = subscriptionID;
            itemLookup.Request                  = new ItemLookupRequest[]{itemLookupRequest};
        
            lock(isAborted) 	isAborted			= "false"; 
            amazonWebService.BeginItemLookup(itemLookup, 
                new AsyncCallback(ItemLookupAsyncCallback), 
                amazonWebService);

        }//LookupItem
        /// <summary>
        ///     the similar item lookup function used internally to perform similar item lookup
        /// </summary>
        private void LookupSimilarItem()
        {
            SimilarityLookupRequest similarityLookupRequest = new SimilarityLookupRequest();
            similarityLookupRequest.ItemId              = new string[] {System.Convert.ToString(searchFieldList["ItemId"])};
            similarityLookupRequest.ResponseGroup       = new string[] {"Small", "Offers"}; //this is by default set

            SimilarityLookup similarLookup              = new SimilarityLookup();
            similarLookup.AssociateTag                  = amazonId;
            similarLookup.SubscriptionId                = subscriptionID;
            similarLookup.Request                       = new SimilarityLookupRequest[]{similarityLookupRequest};
        
            lock(isAborted) 	isAborted			= "false"; 
            amazonWebService.BeginSimilarityLookup(similarLookup, 
                new AsyncCallback(SimilarItemLookupAsyncCallback), 
                amazonWebService);

        }//LookupSimilarItem


        /// <summary>
        ///     this is the callback function that is called when the item search web method returns back to the client
        /// </summary>
        private void ItemSearchAsyncCallback(IAsyncResult asyncResult)
        {
            lock(isAborted){
                if(isAborted.Equals("false")) {
                    try
                    {
                        // The service instance travels as the async state, because
                        // amazonWebService may have been replaced or set to null by AbortSearch.
                        AWSECommerceService aSyncCommerceService    = ((AWSECommerceService) asyncResult.AsyncState);
                        ItemSearchResponse itemSearchResponse       = aSyncCommerceService.EndItemSearch(asyncResult);
                        // A new response object is made for each result, so one handed out earlier
                        // is not changed later.
                        itemResponse                                = new ItemResponse();
                        itemResponse.Items                          = itemSearchResponse.Items;
                        itemResponse.OperationRequest               = itemSearchResponse.OperationRequest;
                        DataAvailable(itemResponse);
                    }//try
                    catch (WebException webException) {
                        if (OnWebException != null) 
                            OnWebException(webException);
                    } //catch
                    catch (Exception exception) {
                        if (OnException != null) 
                            OnException(exception );
                    } //catch
                }//if
            }//lock
        }//ItemSearchAsyncCallback
    
        /// <summary>
        ///     this is the callback function that is called when the item lookup web method returns back to the client
        /// </summary>
        private void ItemLookupAsyncCallback(IAsyncResult asyncResult){
            lock(isAborted){
                if(isAborted.Equals("false")) {
                    try
                    {   
                        AWSECommerceService aSyncCommerceService    = ((AWSECommerceService) asyncResult.AsyncState);
                        ItemLookupResponse itemLookupResponse       = aSyncCommerceService.EndItemLookup(asyncResult);
                        itemResponse                                = new ItemResponse();
                        itemResponse.Items                          =itemLookupResponse.Items;
                        itemResponse.OperationRequest               =itemLookupResponse.OperationRequest;
                        DataAvailable(itemResponse);
                    }//try
                    catch (WebException webException) {
                        if (OnWebException != null) 
                            OnWebException(webException);
                    } //catch
                    catch (Exception exception) {
                        if (OnException != null) 
                            OnException(exception );
                    } //catch
                }//if
            }//lock
        }//ItemLookupAsyncCallback
        /// <summary>
        ///     this is the callback function that is called when the item similarity lookup web method returns back to the client
        /// </summary>
        private void SimilarItemLookupAsyncCallback(IAsyncResult asyncResult)
        {
            lock(isAborted){
                if(isAborted.Equals("false")) {
                    try
                    {   
                        AWSECommerceService aSyncCommerceService    = ((AWSECommerceService) asyncResult.AsyncState);
                        SimilarityLookupResponse similarityLookupResponse = aSyncCommerceService.EndSimilarityLookup(asyncResult);
                        itemResponse                                = new ItemResponse();
                        itemResponse.Items                          =similarityLookupResponse.Items;
                        itemResponse.OperationRequest               =similarityLookupResponse.OperationRequest;
                        DataAvailable(itemResponse);
                    }//try
                    catch (WebException webException) {
                        if (OnWebException != null) 
                            OnWebException(webException);
                    } //catch
                    catch (Exception exception) {
                        if (OnException != null) 
                            OnException(exception );
                    } //catch
                }//if
            }//lock
        }//SimilarItemLookupAsyncCallback


        /// <summary>
        ///     接受传入的email，通过Amazon Web Service的ListSearch获得listId
        /// </summary>
        private string ListSearch(){
            ListSearchRequest	listSearchRequest = new ListSearchRequest();
            listSearchRequest.Email					= System.Convert.ToString(searchFieldList["Email"]);
            listSearchRequest.ListType				= ListSearchRequestListType.WishList;

            ListSearch			listSearch			= new ListSearch();
            listSearch.SubscriptionId				= subscriptionID;
            listSearch.AssociateTag					= amazonId;
            listSearch.Request						= new ListSearchRequest[]{listSearchRequest};

            ListSearchResponse	listSearchResponse = new ListSearchResponse();
            // This call is synchronous and runs before the async list lookup starts.
            listSearchResponse = amazonWebService.ListSearch(listSearch);
            // If no list matches the e-mail an empty id is returned, and that empty id is still
            // passed to ListLookup.
            if (listSearchResponse.Lists[0].List != null)
                return listSearchResponse.Lists[0].List[0].ListId;
            else
                return string.Empty;
        }

        /// <summary>
        ///     使用传入的listId，通过Amazon Web Service's的 ListLookup获得包含在List中的相关Item
        /// </summary>
        private void ListLookup(string listId){
            ListLookupRequest listLookupRequest = new ListLookupRequest();
            listLookupRequest.ListId				= listId;
            listLookupRequest.ListType				= ListLookupRequestListType.WishList;
            // Without the Specified flag the SOAP serializer leaves ListType out of the request.
            listLookupRequest.ListTypeSpecified		=true;
            // Item paging and sort order are reused for the products on the list.
            listLookupRequest.ProductPage			= itemPage;
            listLookupRequest.Sort					= sort;
            listLookupRequest.ResponseGroup			= new string[]{"ListFull","Small","Offers"}; //this is by default set

            ListLookup	listLookup					=new ListLookup();
            listLookup.SubscriptionId				=subscriptionID;
            listLookup.AssociateTag					=amazonId;
            listLookup.Request						= new ListLookupRequest[]{listLookupRequest};

            lock(isAborted) 	isAborted			= "false"; 
            amazonWebService.BeginListLookup(listLookup, 
                new AsyncCallback(ListLookupAsyncCallback), 
                amazonWebService);
      
        }//ListLookup

        /// <summary>
        ///     this is the callback function that is called when the list lookup web method returns back to the client
        /// </summary>
        private void ListLookupAsyncCallback(IAsyncResult asyncResult)
        {
            lock(isAborted){
                if(isAborted.Equals("false")) {
                    try
                    {   
                        AWSECommerceService aSyncCommerceService    = ((AWSECommerceService) asyncResult.AsyncState);
                        ListLookupResponse listLookupResponse       = aSyncCommerceService.EndListLookup(asyncResult);
                        // The list items are turned into the Items shape returned by a search, so
                        // one DataAvailable handler serves both.
                        if(listLookupResponse.Lists[0].List!= null){
                            itemResponse = new ItemResponse();
                            //将listItem转换成ItemSearch返回的数据格式（Items）
                            int count =listLookupResponse.Lists[0].List[0].ListItem.Length;
                            itemResponse.Items = new Items[1];
                            itemResponse.Items[0] = new Items();
                            itemResponse.Items[0].Item = new Item[count];
                            // Page and result totals are copied from the list, so paging works as
                            // it does for a search.
                            itemResponse.Items[0].TotalPages = listLookupResponse.Lists[0].List[0].TotalPages;
                            itemResponse.Items[0].TotalResults=listLookupResponse.Lists[0].List[0].TotalItems;
                            for(int i=0;i<count;i++){
                                itemResponse.Items[0].Item[i] = listLookupResponse.Lists[0].List[0].ListItem[i].Item;
                            }
                            itemResponse.OperationRequest = listLookupResponse.OperationRequest;
                        }
                        else {
                            itemResponse = null;
                        }
                        // If the list is missing, this sends null, which the caller reads as no items.
                        DataAvailable(itemResponse);
                    }//try
                    catch (WebException webException) {
                        if (OnWebException != null) 
                            OnWebException(webException);
                    } //catch
                    catch (Exception exception) {
                        if (OnException != null) 
                            OnException(exception );
                    } //catch
                }//if
            }//lock
        }//ListLookupAsyncCallback

    }//class
}//namespace
