/*
 * Plain data holder for one customer review, which Query.BuildProductReview fills with the integer
 * rating, the parsed date, the summary, and the review text with its paragraph and line-break tags
 * turned into spaces.
 */
using System;

namespace MelvoVio.ShopEdge.OM
{
	public class CustomerReview
	{
		#region Constructors
		public CustomerReview() {}
		#endregion

		#region Properties
		public int Rating
		{
			get
			{
				return rating;
			}
			set
			{
				rating = value;
			}
		}

		public DateTime Date
		{
			get
			{
				return date;
			}
			set
			{
				date = value;
			}
		}

		public string Summary
		{
			get
			{
				return summary;
			}
			set
			{
				summary = value;
			}
		}

		public string Comment
		{
			get
			{
				return comment;
			}
			set
			{
				comment = value;
			}
		}
		#endregion

		#region Members
		private int rating;
		private DateTime date;
		private string summary;
		private string comment;
		#endregion
	}
}
