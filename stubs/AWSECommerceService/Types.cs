// Stand-in for the request and response types of the shop's generated AWSECommerceService web-service client
// (2004-11-10): only the members ShopEdge's provider and object model touch. Compiled into
// 015_MelvoVioShopEdgeAmazonWSProvider beside the four proxy types that part carries itself. SearchIndex on Item and
// Email/ASIN on List are the stand-in's own: AmazonCatalog.xml uses them to file items and wish lists.
using System.Xml.Serialization;

namespace MelvoVio.ShopEdge.AmazonWSProvider
{
    // The request wrappers: one or more requests of the operation plus the caller's ids.
    public class Operation<T>
    {
        public string AssociateTag;
        public string SubscriptionId;
        public T[] Request;
    }
    /// <summary>
    /// One generic base gives these classes their three fields in this stub, whereas the generated
    /// client declares the fields on each operation class itself.
    /// </summary>
    public class ItemSearch : Operation<ItemSearchRequest> {}
    public class ItemLookup : Operation<ItemLookupRequest> {}
    public class SimilarityLookup : Operation<SimilarityLookupRequest> {}
    public class ListSearch : Operation<ListSearchRequest> {}
    public class ListLookup : Operation<ListLookupRequest> {}
    public class CartCreate : Operation<CartCreateRequest> {}
    public class CartModify : Operation<CartModifyRequest> {}

    // SearchService sets the keyword fields by name (Config.xml's paramName) through reflection.
    public class ItemSearchRequest
    {
        public string Sort, SearchIndex, ItemPage;
        public string[] ResponseGroup;
        public string Keywords, Title, Author, Artist;
    }
    public class ItemLookupRequest { public string[] ItemId, ResponseGroup; public string ReviewPage; }
    public class SimilarityLookupRequest { public string[] ItemId, ResponseGroup; }
    public enum ListSearchRequestListType { WishList }
    public class ListSearchRequest { public string Email; public ListSearchRequestListType ListType; }
    public enum ListLookupRequestListType { WishList }
    public class ListLookupRequest
    {
        public string ListId;
        public ListLookupRequestListType ListType;
        public bool ListTypeSpecified;
        public string ProductPage, Sort;
        public string[] ResponseGroup;
    }
    public class CartCreateRequestItem { public string ASIN, Quantity; }
    public class CartCreateRequest { public string MergeCart; public CartCreateRequestItem[] Items; }
    public class CartModifyRequest { public string CartId, HMAC, MergeCart; public CartModifyRequestItem[] Items; }
    public enum CartModifyRequestItemAction { MoveToCart, SaveForLater }
    public enum SellerListingLookupRequestIdType { Exchange, Listing }

    public class OperationRequest {}
    public class ItemsResponse { public Items[] Items; public OperationRequest OperationRequest; }
    public class ItemSearchResponse : ItemsResponse {}
    public class ItemLookupResponse : ItemsResponse {}
    public class SimilarityLookupResponse : ItemsResponse {}
    public class ListSearchResponse { public Lists[] Lists; public OperationRequest OperationRequest; }
    public class ListLookupResponse : ListSearchResponse {}
    public class CartCreateResponse { public Cart[] Cart; }
    public class CartModifyResponse { public Cart[] Cart; }

    public class Items { public Item[] Item; public string TotalPages, TotalResults; }
    public class Lists { public List[] List; }
    public class List
    {
        public string ListId, TotalPages, TotalItems;
        public ListItem[] ListItem;
        public string Email;
        [XmlElement] public string[] ASIN;
    }
    public class ListItem { public Item Item; }

    public class Item
    {
        [XmlAttribute] public string SearchIndex;
        public string ASIN;
        public ItemAttributes ItemAttributes;
        public OfferSummary OfferSummary;
        public Image SmallImage, MediumImage;
        public Offers Offers;
        public CustomerReviews CustomerReviews;
    }
    // Config.xml's infoFields name these fields (fieldName); the object model reads them through reflection.
    public class ItemAttributes
    {
        public string Title, ProductGroup;
        public Price ListPrice;
        [XmlElement] public string[] Author;
        [XmlElement] public string[] Artist;
        public string Publisher, Binding;
    }
    public class Price { public string FormattedPrice; }
    public class OfferSummary { public Price LowestNewPrice; }
    public class Offers { [XmlElement] public Offer[] Offer; }
    public class Offer { [XmlElement] public OfferListing[] OfferListing; }
    public class OfferListing { public Price Price; public string Availability; }
    public class CustomerReviews
    {
        public decimal AverageRating;
        public string TotalReviews;
        [XmlElement] public Review[] Review;
    }
    public class Review { public string Rating, Date, Summary, Content; }

    public class Cart
    {
        public string CartId, HMAC, PurchaseURL;
        public CartItem[] CartItems, SavedForLaterItems;
        public Request Request;
    }
    public class CartItem { public string ASIN, CartItemId, Title; public Price Price; }
    public class Request { public ErrorsError[] Errors; }
    public class ErrorsError { public string Code, Message; }
}
