/*
 * One page of search output passed to DataAvailable subscribers. BuildSearchResults takes
 * ProductTypeName from the first returned item, turns a zero or missing TotalPages or TotalResults
 * into 1, and copies the query's CurrentPage.
 */
namespace MelvoVio.ShopEdge.OM
{
	public class SearchResult
	{
		#region Constructors
		public SearchResult() {}
		#endregion

		#region Properties
		public string ProductTypeName
		{
			get
			{
				return productTypeName;
			}
			set
			{
				productTypeName = value;
			}
		}

		public ResultItemList ResultItems
		{
			get
			{
				return resultItems;
			}
			set
			{
				resultItems = value;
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

		public int TotalResults
		{
			get
			{
				return totalResults;
			}
			set
			{
				totalResults = value;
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
		#endregion

		#region Members
		private string productTypeName;
		private ResultItemList resultItems;
		private int totalPages;
		private int totalResults;
		private int currentPage;
		#endregion
	}
}
