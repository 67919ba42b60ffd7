// Stand-in for the shop's generated AWSECommerceService web-service client: the operations ShopEdge calls, answered
// from the local catalogue AmazonCatalog.xml beside this assembly (items filed by search index, wish lists by e-mail)
// instead of the shop's SOAP endpoint. Prices take the currency of the locale host in Url. Begin* work on a pool
// thread and call back; End* return the answer or rethrow the failure (an unreadable catalogue is a WebException,
// as an unreachable service would be). Carts live while the process does.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Net;
using System.Reflection;
using System.Security.Cryptography;
using System.Text;
using System.Text.RegularExpressions;
using System.Threading;
using System.Xml.Serialization;

namespace MelvoVio.ShopEdge.AmazonWSProvider
{
    [XmlRoot("Catalog")]
    public class AmazonCatalog
    {
        [XmlElement("Item")] public Item[] Item = new Item[0];
        [XmlElement("List")] public List[] List = new List[0];
    }

    /// <summary>
    /// The real generated client derives from SoapHttpClientProtocol and sends each call over SOAP.
    /// This stub derives from nothing, so it has none of the protocol members (Timeout,
    /// Credentials, Proxy and the like), and every answer is built in process from the catalogue.
    /// </summary>
    public class AWSECommerceService
    {
        const string Namespace = "http://webservices.amazon.com/AWSECommerceService/2004-11-10";
        static readonly Dictionary<string, Cart> carts = new Dictionary<string, Cart>();
        static readonly HMACSHA1 signer = new HMACSHA1(Guid.NewGuid().ToByteArray());
        static int lastCartId = 1000;

        /// <summary>
        /// The generated client sets Url to the service endpoint in its constructor. Here Url stays
        /// null until the caller sets it, and Host then falls back to soap.amazon.com.
        /// </summary>
        public string Url;
        private Call current;

        class Call : IAsyncResult
        {
            public object State, Result;
            public Exception Error;
            public volatile bool Canceled;
            public readonly ManualResetEvent Done = new ManualResetEvent(false);
            public object AsyncState { get { return State; } }
            public WaitHandle AsyncWaitHandle { get { return Done; } }
            public bool CompletedSynchronously { get { return false; } }
            public bool IsCompleted { get { return Done.WaitOne(0); } }
        }

        /// <summary>
        /// Unlike the real Abort, which aborts the pending web request, this only flags the latest
        /// call made by Begin. That work still runs to its end, and its callback still fires. Only
        /// End then throws the RequestCanceled WebException. A call started earlier on the same
        /// instance is no longer current and cannot be flagged.
        /// </summary>
        public void Abort()
        {
            Call call = current;
            if (call != null) call.Canceled = true;
        }

        IAsyncResult Begin(Func<object> work, AsyncCallback callback, object state)
        {
            Call call = current = new Call();
            call.State = state;
            ThreadPool.QueueUserWorkItem(delegate
            {
                try { call.Result = work(); }
                catch (Exception e) { call.Error = e; }
                if (call.Canceled) call.Error = new WebException("The request was canceled.", WebExceptionStatus.RequestCanceled);
                call.Done.Set();
                if (callback != null) callback(call);
            });
            return call;
        }

        static T End<T>(IAsyncResult asyncResult)
        {
            Call call = (Call)asyncResult;
            call.Done.WaitOne();
            if (call.Error != null) throw call.Error;
            return (T)call.Result;
        }

        public IAsyncResult BeginItemSearch(ItemSearch itemSearch, AsyncCallback callback, object state)
        {
            return Begin(delegate
            {
                ItemSearchRequest request = itemSearch.Request[0];
                List<Item> hits = new List<Item>();
                foreach (Item item in Load().Item)
                    if (item.SearchIndex == request.SearchIndex && Matches(item, request)) hits.Add(item);
                SortItems(hits, request.Sort);
                ItemSearchResponse response = new ItemSearchResponse();
                response.Items = new Items[] { Page(hits, request.ItemPage, 10) };
                return response;
            }, callback, state);
        }

        public ItemSearchResponse EndItemSearch(IAsyncResult asyncResult) { return End<ItemSearchResponse>(asyncResult); }

        // Lookup by item id; the customer reviews come 5 to a ReviewPage.
        public IAsyncResult BeginItemLookup(ItemLookup itemLookup, AsyncCallback callback, object state)
        {
            return Begin(delegate
            {
                ItemLookupRequest request = itemLookup.Request[0];
                List<Item> hits = new List<Item>();
                int reviewPage = ToPage(request.ReviewPage);
                foreach (Item item in Load().Item)
                {
                    if (Array.IndexOf(request.ItemId, item.ASIN) < 0) continue;
                    CustomerReviews reviews = item.CustomerReviews;
                    if (reviews != null)
                    {
                        List<Review> all = new List<Review>(reviews.Review ?? new Review[0]);
                        int skip = Math.Min((reviewPage - 1) * 5, all.Count);
                        reviews.TotalReviews = all.Count.ToString();
                        reviews.Review = all.GetRange(skip, Math.Min(5, all.Count - skip)).ToArray();
                    }
                    hits.Add(item);
                }
                ItemLookupResponse response = new ItemLookupResponse();
                response.Items = new Items[] { Page(hits, "1", 10) };
                return response;
            }, callback, state);
        }

        public ItemLookupResponse EndItemLookup(IAsyncResult asyncResult) { return End<ItemLookupResponse>(asyncResult); }

        // Similar items: the others filed under the same search index.
        public IAsyncResult BeginSimilarityLookup(SimilarityLookup similarityLookup, AsyncCallback callback, object state)
        {
            return Begin(delegate
            {
                AmazonCatalog catalog = Load();
                Item of = Find(catalog, similarityLookup.Request[0].ItemId[0]);
                List<Item> hits = new List<Item>();
                foreach (Item item in catalog.Item)
                    if (of != null && item != of && item.SearchIndex == of.SearchIndex) hits.Add(item);
                SimilarityLookupResponse response = new SimilarityLookupResponse();
                response.Items = new Items[] { Page(hits, "1", 10) };
                return response;
            }, callback, state);
        }

        public SimilarityLookupResponse EndSimilarityLookup(IAsyncResult asyncResult) { return End<SimilarityLookupResponse>(asyncResult); }

        // The wish lists filed under the e-mail address (List is null when there is none).
        public ListSearchResponse ListSearch(ListSearch listSearch)
        {
            List<List> found = new List<List>();
            foreach (List list in Load().List)
                if (string.Compare(list.Email, listSearch.Request[0].Email, true) == 0) found.Add(list);
            ListSearchResponse response = new ListSearchResponse();
            response.Lists = new Lists[] { new Lists() };
            if (found.Count > 0) response.Lists[0].List = found.ToArray();
            return response;
        }

        // A wish list's items, 10 to a ProductPage.
        public IAsyncResult BeginListLookup(ListLookup listLookup, AsyncCallback callback, object state)
        {
            return Begin(delegate
            {
                ListLookupRequest request = listLookup.Request[0];
                AmazonCatalog catalog = Load();
                ListLookupResponse response = new ListLookupResponse();
                response.Lists = new Lists[] { new Lists() };
                foreach (List list in catalog.List)
                {
                    if (list.ListId != request.ListId) continue;
                    List<Item> items = new List<Item>();
                    foreach (string asin in list.ASIN ?? new string[0])
                        if (Find(catalog, asin) != null) items.Add(Find(catalog, asin));
                    Items page = Page(items, request.ProductPage, 10);
                    List answer = new List();
                    answer.ListId = list.ListId;
                    answer.TotalItems = page.TotalResults;
                    answer.TotalPages = page.TotalPages;
                    answer.ListItem = Array.ConvertAll(page.Item ?? new Item[0], delegate(Item item) { ListItem li = new ListItem(); li.Item = item; return li; });
                    response.Lists[0].List = new List[] { answer };
                }
                return response;
            }, callback, state);
        }

        public ListLookupResponse EndListLookup(IAsyncResult asyncResult) { return End<ListLookupResponse>(asyncResult); }

        // A new cart holding one line per catalogue item asked for; an unknown item is an error of the request.
        public CartCreateResponse CartCreate(CartCreate cartCreate)
        {
            AmazonCatalog catalog = Load();
            Cart cart = new Cart();
            List<CartItem> lines = new List<CartItem>();
            List<ErrorsError> errors = new List<ErrorsError>();
            cart.CartId = "102-" + Interlocked.Increment(ref lastCartId) + "-" + Environment.TickCount % 10000000;
            lock (signer)
                cart.HMAC = Convert.ToBase64String(signer.ComputeHash(Encoding.UTF8.GetBytes(cart.CartId)));
            foreach (CartCreateRequestItem wanted in cartCreate.Request[0].Items)
            {
                Item item = Find(catalog, wanted.ASIN);
                if (item == null)
                {
                    errors.Add(Error(wanted.ASIN + " is not a valid value for ASIN."));
                    continue;
                }
                CartItem line = new CartItem();
                line.ASIN = item.ASIN;
                line.CartItemId = "U" + cart.CartId.Replace("-", "") + lines.Count;
                line.Title = item.ItemAttributes.Title;
                line.Price = item.Offers != null ? item.Offers.Offer[0].OfferListing[0].Price : item.ItemAttributes.ListPrice;
                lines.Add(line);
            }
            cart.CartItems = lines.ToArray();
            cart.PurchaseURL = "https://" + Host().Replace("soap.", "www.") + "/gp/cart/aws-merge.html?cart-id=" + cart.CartId
                + "&associate-id=" + cartCreate.AssociateTag + "&hmac=" + Uri.EscapeDataString(cart.HMAC) + "&MergeCart=True";
            cart.Request = new Request();
            if (errors.Count > 0) cart.Request.Errors = errors.ToArray();
            lock (carts) carts[cart.CartId] = cart;
            CartCreateResponse response = new CartCreateResponse();
            response.Cart = new Cart[] { cart };
            return response;
        }

        // Changes a cart made by CartCreate: the cart id and HMAC must match it and each item id must be one of its lines.
        public CartModifyResponse CartModify(CartModify cartModify)
        {
            CartModifyRequest request = cartModify.Request[0];
            Cart cart;
            Cart answer = new Cart();
            List<ErrorsError> errors = new List<ErrorsError>();
            lock (carts)
                if (!carts.TryGetValue(request.CartId ?? "", out cart) || cart.HMAC != request.HMAC) cart = null;
            if (cart == null)
                errors.Add(Error("The cart id and HMAC do not name a cart."));
            else
            {
                answer.CartId = cart.CartId;
                answer.HMAC = cart.HMAC;
                answer.PurchaseURL = cart.PurchaseURL;
                // The answer carries the cart's lines as they already stand. Each change in the
                // request is only checked against them, never applied, so no quantity changes. The
                // shop's service alters the cart's items on CartModify.
                answer.CartItems = cart.CartItems;
                foreach (CartModifyRequestItem change in request.Items)
                    if (Array.Find(cart.CartItems, delegate(CartItem line) { return line.CartItemId == change.CartItemId; }) == null)
                        errors.Add(Error(change.CartItemId + " is not an item of cart " + cart.CartId + "."));
            }
            answer.Request = new Request();
            if (errors.Count > 0) answer.Request.Errors = errors.ToArray();
            CartModifyResponse response = new CartModifyResponse();
            response.Cart = new Cart[] { answer };
            return response;
        }

        static ErrorsError Error(string message)
        {
            ErrorsError error = new ErrorsError();
            error.Code = "AWS.InvalidParameterValue";
            error.Message = message;
            return error;
        }

        string Host()
        {
            return Url == null ? "soap.amazon.com" : new Uri(Url).Host;
        }

        AmazonCatalog Load()
        {
            string file = Path.Combine(Path.GetDirectoryName(typeof(AWSECommerceService).Assembly.Location), "AmazonCatalog.xml");
            string text;
            try { text = File.ReadAllText(file); }
            catch (IOException e) { throw new WebException("The catalogue " + file + " can't be read: " + e.Message, e, WebExceptionStatus.ConnectFailure, null); }
            if (Host().EndsWith(".co.uk")) text = text.Replace(">$", ">\u00a3");
            else if (Host().EndsWith(".ca")) text = text.Replace(">$", ">CDN$ ");
            return (AmazonCatalog)new XmlSerializer(typeof(AmazonCatalog), Namespace).Deserialize(new StringReader(text));
        }

        static Item Find(AmazonCatalog catalog, string asin)
        {
            return Array.Find(catalog.Item, delegate(Item item) { return item.ASIN == asin; });
        }

        // Every keyword field set must be found (any case) in the item attribute of that name; Keywords in any of them.
        static bool Matches(Item item, ItemSearchRequest request)
        {
            foreach (FieldInfo field in typeof(ItemSearchRequest).GetFields())
            {
                string wanted = field.GetValue(request) as string;
                if (string.IsNullOrEmpty(wanted) || field.Name == "Sort" || field.Name == "SearchIndex" || field.Name == "ItemPage") continue;
                string text = "";
                foreach (FieldInfo attribute in typeof(ItemAttributes).GetFields())
                {
                    object value = attribute.GetValue(item.ItemAttributes);
                    if (field.Name == "Keywords" || attribute.Name == field.Name)
                        text += " " + (value is string[] ? string.Join(" ", (string[])value) : value as string);
                }
                if (text.IndexOf(wanted, StringComparison.OrdinalIgnoreCase) < 0) return false;
            }
            return true;
        }

        // titlerank / pricerank, reversed by a leading "-" or "inverse-"; any other sort keeps the catalogue order.
        static void SortItems(List<Item> items, string sort)
        {
            if (sort == null || !sort.EndsWith("titlerank") && !sort.EndsWith("pricerank")) return;
            bool byTitle = sort.EndsWith("titlerank");
            items.Sort(delegate(Item a, Item b)
            {
                return byTitle ? string.Compare(a.ItemAttributes.Title, b.ItemAttributes.Title, true) : Amount(a).CompareTo(Amount(b));
            });
            if (sort.StartsWith("-") || sort.StartsWith("inverse")) items.Reverse();
        }

        static decimal Amount(Item item)
        {
            Price price = item.OfferSummary != null ? item.OfferSummary.LowestNewPrice : item.ItemAttributes.ListPrice;
            string digits = price == null ? "" : Regex.Replace(price.FormattedPrice, "[^0-9.]", "");
            return digits.Length == 0 ? 0 : decimal.Parse(digits, CultureInfo.InvariantCulture);
        }

        static int ToPage(string page)
        {
            return string.IsNullOrEmpty(page) ? 1 : Math.Max(1, int.Parse(page));
        }

        // One page of the hits with the totals; Item stays null when the page holds nothing.
        static Items Page(List<Item> hits, string page, int size)
        {
            Items items = new Items();
            int skip = Math.Min((ToPage(page) - 1) * size, hits.Count);
            items.TotalResults = hits.Count.ToString();
            items.TotalPages = ((hits.Count + size - 1) / size).ToString();
            if (skip < hits.Count) items.Item = hits.GetRange(skip, Math.Min(size, hits.Count - skip)).ToArray();
            return items;
        }
    }
}
