/*
 * Field with a DirectSearch flag fixed at construction; SearchFieldList.ReadXML sets it from XML,
 * and Products.BuildQuery sets it true for the ASIN field.
 */
namespace MelvoVio.ShopEdge.OM
{
	public class SearchField : Field
	{
		private bool directSearch;
		public bool DirectSearch
		{
			get
			{
				return directSearch;
			}
		}

		public SearchField() : this(null, null, null, false)
		{
		}

		public SearchField(string displayName, string key, bool directSearch) : this(displayName, key, null, directSearch)
		{
		}

		public SearchField(string displayName, string key, string keyValue, bool directSearch) : base(displayName, key, keyValue)
		{
			this.directSearch = directSearch;
		}
	}
}
