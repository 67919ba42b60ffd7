/*
 * A page of customer reviews for one product plus the totals around it, built by
 * Query.BuildProductReview. TotalPages counts pages of five reviews, capped at 20, and when the
 * cap applies TotalCustomerReviews is set to 100; CurrentPage echoes the query's page number.
 */
namespace MelvoVio.ShopEdge.OM
{
	public class Review
	{
		#region Constructors
		public Review(){}
		#endregion
		
		#region Properties
		public double AverageCustomerRating
		{
			get
			{
				return averageCustomerRating;
			}
			set
			{
				averageCustomerRating = value;
			}
		}

		public int TotalCustomerReviews
		{
			get
			{
				return totalCustomerReviews;
			}
			set
			{
				totalCustomerReviews = value;
			}
		}

		public CustomerReviewList CustomerReviews
		{
			get
			{
				return customerReviews;
			}
			set
			{
				customerReviews = value;
			}
		}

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

		public int TotalPages
		{
			get
			{
				return totalPages;
			}
			set
			{
				totalPages = value;
			}
		}
		#endregion

		#region Members
		private double averageCustomerRating;
		private int totalCustomerReviews;
		private CustomerReviewList customerReviews;
		private int currentPage;
		private int totalPages;
		#endregion
	}
}
