/*
 * Runs product searches and review lookups against the remote web service and turns its replies
 * into SearchResult and Review objects. Callers set the search properties, subscribe to the
 * events, then call ExecuteQuery or ExecuteReviewQuery; the request runs in SearchService or
 * ItemReview, which call back BuildSearchResults, BuildReviewResults or one of the exception
 * handlers. The isAborted flag is shared by both paths and lets AbortQuery and AbortReviewQuery
 * drop a reply that arrives later. Handlers are detached on abort and on any error, and attached
 * again by the next request.
 */
using System;
using System.Net;
using MelvoVio.ShopEdge.AmazonWSProvider;
using MelvoVio.ShopEdge.AmazonWSProvider.Services;
using MelvoVio.ShopEdge.AmazonWSProvider.OM;

namespace MelvoVio.ShopEdge.OM
{
	public class Query
	{
		#region Constructors
		public Query() {}
		#endregion

		#region Delegates and Events
		/// <summary>
		/// Raised with the parsed page of results, or with null when the reply holds no item
		/// collection.
		/// </summary>
		public delegate void DataAvailableEventHandler(SearchResult searchResult);
		public event DataAvailableEventHandler DataAvailable;

		public delegate void ReviewDataAvailableEventHandler(Review review);
		public event ReviewDataAvailableEventHandler ReviewDataAvailable;

		/// <summary>
		/// Raised when a service reports a WebException; every other failure is passed to
		/// OnException.
		/// </summary>
		public delegate void WebExceptionEventHandler(WebException sender);
		public event WebExceptionEventHandler OnWebException;

		public delegate void ExceptionEventHandler(Exception exception);
		public event ExceptionEventHandler OnException;
		#endregion
		
		#region Properties
		/// <summary>
		/// Sent as the search index; the value WishList switches ExecuteQuery to a wish-list
		/// search.
		/// </summary>
		private string productTypeKey = string.Empty;

		public string ProductTypeKey
		{
			set
			{
				productTypeKey = value;
			}
		}

		private SearchFieldList searchFieldList = null;

		public SearchFieldList SearchFieldList
		{
			set
			{
				searchFieldList = value;
				// Clearing listID means the next wish-list search starts without the identifier
				// from an earlier list.
				listID = string.Empty;
			}
		}

		private string currentSort = string.Empty;

		public string CurrentSort
		{
			set
			{
				currentSort = value;
			}
		}

		/// <summary>
		/// Starts at 1; sent as the page number for both search and review requests and copied into
		/// their results.
		/// </summary>
		private int currentPage = 1;

		public int CurrentPage
		{
			get
			{
				return currentPage;
			}
			set
			{
				currentPage = value;
			}
		}

		private string whereAt = string.Empty;

		public string WhereAt
		{
			get
			{
				return whereAt;
			}
			set
			{
				whereAt = value;
			}
		}

		/// <summary>
		/// When true, TotalResults counts the items in the reply instead of using the service's
		/// reported total.
		/// </summary>
		private bool searchSimilarItems = false;

		public bool SearchSimilarItems
		{
			get
			{
				return searchSimilarItems;
			}
			set
			{
				searchSimilarItems = value;
			}
		}
		#endregion

		#region Members
		/// <summary>
		/// Wish-list identifier returned by the previous SearchWishList call and passed back into
		/// the next one.
		/// </summary>
		private string listID = string.Empty;
		/// <summary>
		/// Abort flag kept as the text true or false; the Build methods check it to discard replies
		/// after an abort.
		/// </summary>
		private string isAborted = string.Empty;

		/// <summary>
		/// Created on first use and reused afterwards, so its event handlers have to be detached
		/// and reattached rather than simply added again.
		/// </summary>
		private SearchService searchService = null;
		private ItemReview itemReview = null;
		#endregion

		#region Public Methods
		/// <summary>
		/// Builds the service request from the current properties and starts it; results arrive
		/// later through BuildSearchResults. SearchFieldList must be set before calling; a failure
		/// here is reported through OnException.
		/// </summary>
		public void ExecuteQuery()
		{
			try
			{
				if (searchService == null)
				{
					searchService = new SearchService();
				}
				//Setting the parameters
				searchService.AmazonId = Config.AmazonId;
				searchService.SubscriptionID = Config.SubscriptionID;
				searchService.SearchIndex = productTypeKey;
				searchService.ItemPage = currentPage.ToString();
				searchService.Sort = currentSort;
				searchService.SearchSimilarItems = searchSimilarItems;
				// Only fields with a non-empty value are added to the request.
				foreach (SearchField searchField in searchFieldList)
				{
					if (searchField.KeyValue.Length != 0)
					{
						searchService.AddSearchField(searchField.Key, searchField.KeyValue, searchField.DirectSearch);
					}
				}
				// Clears an earlier abort before the request starts so that its reply is not
				// discarded.
				lock(isAborted)
				{
					isAborted = "false";
				}
				// Removing before adding keeps exactly one subscription of each handler: removing
				// a delegate that is not attached does nothing, and delegates match by target and
				// method, so repeated queries never stack handlers that would build each reply
				// twice.
				SetSearchEventHandlers(false);
				SetSearchEventHandlers(true);
				// Wish-list searches return a list identifier that is kept for the next call;
				// every other key goes through the general search.
				if (productTypeKey.Equals("WishList"))
				{
					listID = searchService.SearchWishList(listID);
				}
				else
				{
					searchService.Search();
				}
			}
			catch (Exception exception)
			{
				Query_OnException(exception);
			}
		}

		/// <summary>
		/// Requests the reviews for one product at the page held in CurrentPage; the parsed Review
		/// arrives later through ReviewDataAvailable.
		/// </summary>
		public void ExecuteReviewQuery(string amazonProductId)
		{
			try
			{
				if (itemReview == null)
				{
					itemReview = new ItemReview();
				}
				//Setting the parameters
				itemReview.AmazonId = Config.AmazonId;
				itemReview.SubscriptionID = Config.SubscriptionID;
				itemReview.ReviewPage = System.Convert.ToString(currentPage);
				lock(isAborted)
				{
					isAborted = "false";
				}
				// Same detach-then-attach pairing as in ExecuteQuery, for the review service.
				SetReviewEventHandlers(false);
				SetReviewEventHandlers(true);
				itemReview.GetReviews(amazonProductId);
			}
			catch (Exception exception)
			{
			}
		}

		/// <summary>
		/// Sets the shared flag, detaches the search handlers so no later reply reaches this
		/// object, and asks the service to stop; because the flag is shared, a pending review reply
		/// is dropped too.
		/// </summary>
		public void AbortQuery()
		{
			try
			{
				lock(isAborted)
				{
					isAborted = "true";
				}
				SetSearchEventHandlers(false);
				if (searchService != null)
				{
					searchService.AbortSearch();
				}
			}
			catch (Exception exception)
			{
			}
		}


		/// <summary>
		/// Review counterpart of AbortQuery; it sets the same shared flag, so a pending search
		/// reply is dropped as well.
		/// </summary>
		public void AbortReviewQuery()
		{
			try
			{
				lock(isAborted)
				{
					isAborted = "true";
				}
				SetReviewEventHandlers(false);
				if (itemReview != null)
				{
					itemReview.AbortSearch();
				}
			}
			catch (Exception exception)
			{
			}
		}
		
		/// <summary>
		/// Copies Config.CurrentLocale into the static ServicePreferences.Locale; being static, it
		/// needs no Query instance.
		/// </summary>
		public static void SetServiceUrl()
		{
			try
			{
				ServicePreferences.Locale = Config.CurrentLocale;
			}
			catch (Exception exception)
			{
			}
		}
		#endregion

		#region Private Methods
		/// <summary>
		/// This method parses the result items and stores the result in a SearchResult object.
		/// Firstly, it checks whether the search has been aborted. For each item in the collection returned by Amazon service, 
		/// it extracts the desired information.
		/// The search result object is then used to notify the subscribers once the data is available.
		/// </summary>
		private void BuildSearchResults(ItemResponse itemResponse)
		{
			try
			{
				// A reply that arrives after either abort method is dropped without raising any
				// event.
				lock(isAborted)
				{
					if (isAborted.Equals("true"))
					{
						return;
					}
				}
				
				// Stays null when the reply or its first item group is missing, and DataAvailable
				// is then raised with null.
				SearchResult searchResult = null;

				// Only the first item group of the reply is read.
				if (itemResponse != null && itemResponse.Items[0].Item != null)
				{
					ResultItemList resultItemList = new ResultItemList();

					foreach (MelvoVio.ShopEdge.AmazonWSProvider.Item xmlItem in itemResponse.Items[0].Item)
					{
						// Items without a title are skipped and do not appear in the list.
						if (xmlItem.ItemAttributes.Title != null)
						{
							ResultItem resultItem = new ResultItem();
							
							resultItem.ProductGroup = xmlItem.ItemAttributes.ProductGroup;

							resultItem.AmazonProductId = xmlItem.ASIN;

							// A missing price, offer summary or offer surfaces as a
							// NullReferenceException and is recorded as NA, so one incomplete item
							// does not fail the whole page.
							try
							{
								resultItem.ListPrice = xmlItem.ItemAttributes.ListPrice.FormattedPrice;
							}
							catch(System.NullReferenceException)
							{
								resultItem.ListPrice = "NA";
							}

							try
							{
								resultItem.LowestNewPrice = xmlItem.OfferSummary.LowestNewPrice.FormattedPrice;
							}
							catch(System.NullReferenceException)
							{
								resultItem.LowestNewPrice = "NA";
							}
							
							resultItem.Title = xmlItem.ItemAttributes.Title;

							if(xmlItem.SmallImage != null)
							{
								resultItem.ImageURLSmall = xmlItem.SmallImage.URL;
							}
							
							// The medium image is used as the large image.
							if(xmlItem.MediumImage != null)
							{
								resultItem.ImageURLLarge = xmlItem.MediumImage.URL;
							}

							try
							{
								resultItem.Price = xmlItem.Offers.Offer[0].OfferListing[0].Price.FormattedPrice;
							}
							catch(System.NullReferenceException)
							{
								resultItem.Price = "NA";
							}

							try
							{
								resultItem.Availability = xmlItem.Offers.Offer[0].OfferListing[0].Availability;
							}
							catch(System.NullReferenceException)
							{
								resultItem.Availability = "NA";
							}

							// Fills the info fields defined for this product group by matching
							// each field's Key against the public field names of the reply's
							// attributes object through reflection.
							InfoFieldList infoFieldList = Products.GetInfoFieldListByProductGroup(resultItem.ProductGroup);
							foreach (InfoField infoField in infoFieldList)
							{
								foreach (System.Reflection.FieldInfo fieldName in xmlItem.ItemAttributes.GetType().GetFields())
								{
									if (fieldName.Name.Equals(infoField.Key))
									{
										// Strings are copied as they are and string arrays are
										// joined with a comma and space, so {"A", "B"} becomes "A,
										// B"; a null value becomes NA, and fields of any other
										// type keep their previous value.
										if (fieldName.FieldType.Equals(typeof(string)))
										{
											if (fieldName.GetValue(xmlItem.ItemAttributes) != null)
											{
												infoField.KeyValue = fieldName.GetValue(xmlItem.ItemAttributes).ToString();
											}
											else
											{
												infoField.KeyValue = "NA";
											}
										}
										else if (fieldName.FieldType.Equals(typeof(string[])))
										{
											if (fieldName.GetValue(xmlItem.ItemAttributes) != null)
											{
												string[] kvpArray = (string[])fieldName.GetValue(xmlItem.ItemAttributes);
												
												infoField.KeyValue = kvpArray[0];
												
												for(int i=1; i<kvpArray.Length; i++)
												{
													infoField.KeyValue += ", " + kvpArray[i];
												}
											}
											else
											{
												infoField.KeyValue = "NA";
											}
										}
									}
								}
							}
							resultItem.InfoFieldList = infoFieldList;

							if (xmlItem.CustomerReviews != null)
							{
								resultItem.AverageRating = xmlItem.CustomerReviews.AverageRating;
							}

							// BuildProductReview returns null when the item has no review block.
							resultItem.Review = BuildProductReview(xmlItem.CustomerReviews);

							resultItemList.Add(resultItem);
						}
					}
					searchResult = new SearchResult();
					// The type name comes from the first item of the raw reply, even if that item
					// was skipped for lacking a title.
					searchResult.ProductTypeName = itemResponse.Items[0].Item[0].ItemAttributes.ProductGroup;
					searchResult.ResultItems = resultItemList;
					try
					{
						// A total of zero, or a missing total, is reported as one page.
						searchResult.TotalPages = Convert.ToInt32(itemResponse.Items[0].TotalPages);
						if (searchResult.TotalPages == 0)
						{
							searchResult.TotalPages = 1;
						}
					}
					catch (System.NullReferenceException){
						searchResult.TotalPages = 1;
					}
					try
					{
						// For similar-item searches the total is the number of items in this
						// reply, so 10 items give TotalResults 10; otherwise the service's own
						// total is used, with zero or missing becoming 1.
						if (searchSimilarItems)
						{
							if(itemResponse.Items[0].Item == null)
							{
								searchResult.TotalResults = 1;
							}
							else
							{
								searchResult.TotalResults = itemResponse.Items[0].Item.Length;
							}
						}
						else
						{
							searchResult.TotalResults = Convert.ToInt32(itemResponse.Items[0].TotalResults);
						}
						if (searchResult.TotalResults == 0)
						{
							searchResult.TotalResults = 1;
						}
					}
					catch (System.NullReferenceException){
						searchResult.TotalResults = 1;
					}
					searchResult.CurrentPage = currentPage;
				}
				DataAvailable(searchResult);
			}
			catch (Exception exception)
			{
				Query_OnException(exception);
			}
		}

		/// <summary>
		/// This method parses the result items and stores the result in a Review object.
		/// Firstly, it checks whether the search has been aborted. For each review in the collection returned by Amazon service, 
		/// it extracts the desired information.
		/// The review result object is then used to notify the subscribers once the data is available.
		/// </summary>
		private void BuildReviewResults(CustomerReviews customerReviews)
		{
			try
			{
				lock(isAborted)
				{
					if (isAborted.Equals("true"))
					{
						return;
					}
				}
				
				// Uses the same parsing as search results; a null review block gives a null
				// Review.
				Review review = BuildProductReview(customerReviews);

				ReviewDataAvailable(review);

			}
			catch (Exception exception)
			{
				Query_OnException(exception);
			}
		}

		/// <summary>
		/// Converts the service's review block into a Review, or returns null when the block is
		/// null. Pages hold five reviews: 23 reviews give 23/5 + 1 = 5 pages and 20 give 4. Above
		/// 20 pages both figures are capped, so 150 reviews report 20 pages and 100 reviews.
		/// </summary>
		private Review BuildProductReview(CustomerReviews customerReviews)
		{
			Review review = null;
			if(customerReviews != null)
			{
				review = new Review();
				review.CurrentPage = currentPage;
				review.AverageCustomerRating = Convert.ToDouble(customerReviews.AverageRating);
				review.TotalCustomerReviews = Convert.ToInt32(customerReviews.TotalReviews);
				if (review.TotalCustomerReviews%5 != 0)
				{
					review.TotalPages = review.TotalCustomerReviews/5 + 1;
				}
				else
				{
					review.TotalPages = review.TotalCustomerReviews/5;
				}
				if (review.TotalPages > 20)
				{
					review.TotalPages = 20;
					review.TotalCustomerReviews = 100;
				}
				
				CustomerReviewList customerReviewList = new CustomerReviewList();
						
				foreach (MelvoVio.ShopEdge.AmazonWSProvider.Review xmlCustomerReview in customerReviews.Review)
				{
					CustomerReview customerReview = new CustomerReview();
					
					customerReview.Rating = Convert.ToInt32(xmlCustomerReview.Rating);

					customerReview.Date = Convert.ToDateTime(xmlCustomerReview.Date);

					customerReview.Summary = xmlCustomerReview.Summary;

					// Only the uppercase tags <P> and <BR> become spaces, and the cleaned text is
					// also written back onto the reply object.
					xmlCustomerReview.Content = xmlCustomerReview.Content.Replace("<P>", " ");
					xmlCustomerReview.Content = xmlCustomerReview.Content.Replace("<BR>", " ");
					customerReview.Comment = xmlCustomerReview.Content;
					
					customerReviewList.Add(customerReview);
				}
				review.CustomerReviews = customerReviewList;
			}
			return review;
		}
		
		/// <summary>
		/// For the web exceptions, this method calls the function for removing event listeners and then notifies the subscribers.
		/// </summary>
		private void Query_OnWebException (WebException sender)
		{
			try
			{
				// The null checks are needed because SetSearchEventHandlers and
				// SetReviewEventHandlers use their service object without checking it.
				if (searchService != null)
				{
					SetSearchEventHandlers(false);
				}

				if (itemReview != null)
				{
					SetReviewEventHandlers(false);
				}

				OnWebException(sender);
			}
			catch (Exception exception)
			{
			}
		}

		/// <summary>
		/// For the other exceptions, this method calls the function for removing event listeners and then notifies the subscribers.
		/// </summary>
		private void Query_OnException (Exception exception)
		{
			try
			{
				if (searchService != null)
				{
					SetSearchEventHandlers(false);
				}

				if (itemReview != null)
				{
					SetReviewEventHandlers(false);
				}

				OnException(exception);
			}
			catch (Exception ex)
			{
			}
		}

		/// <summary>
		/// This method adds and removes the event handlers for the SearchService class.
		/// </summary>
		private void SetSearchEventHandlers(bool status)
		{
			// Requires searchService to exist; detaching a handler that is not attached does
			// nothing.
			if (status)
			{
				searchService.DataAvailable += new SearchService.DataAvailableEventHandler(BuildSearchResults);
				searchService.OnWebException += new SearchService.WebExceptionEventHandler(Query_OnWebException);
				searchService.OnException += new SearchService.ExceptionEventHandler(Query_OnException);
			}
			else
			{
				searchService.DataAvailable -= new SearchService.DataAvailableEventHandler(BuildSearchResults);
				searchService.OnWebException -= new SearchService.WebExceptionEventHandler(Query_OnWebException);
				searchService.OnException -= new SearchService.ExceptionEventHandler(Query_OnException);
			}
		}

		/// <summary>
		/// This method adds and removes the event handlers for the ItemReview class.
		/// </summary>
		private void SetReviewEventHandlers(bool status)
		{
			if (status)
			{
				itemReview.DataAvailable += new ItemReview.DataAvailableEventHandler(BuildReviewResults);
				itemReview.OnWebException += new ItemReview.WebExceptionEventHandler(Query_OnWebException);
				itemReview.OnException += new ItemReview.ExceptionEventHandler(Query_OnException);
			}
			else
			{
				itemReview.DataAvailable -= new ItemReview.DataAvailableEventHandler(BuildReviewResults);
				itemReview.OnWebException -= new ItemReview.WebExceptionEventHandler(Query_OnWebException);
				itemReview.OnException -= new ItemReview.ExceptionEventHandler(Query_OnException);
			}
		}

		/// <summary>
		/// This method check whether searchService and itemReview are null or not. If not, it removes the event handlers from them.
		/// </summary>
		private void DisposeComponents()
		{
			//Removing event handlers for searchService
			if (searchService != null)
			{
				SetSearchEventHandlers(false);
			}
			// Dropping the references makes the next Execute call create fresh service objects.
			searchService = null;

			//Removing event handlers for itemReview
			if (itemReview != null)
			{
				SetReviewEventHandlers(false);
			}
			itemReview = null;
		}
		#endregion
	}
}
