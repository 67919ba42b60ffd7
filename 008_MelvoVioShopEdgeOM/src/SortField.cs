/*
 * Field for a sort option; SortFieldList and Products.SetSortOrder set the selected option's
 * KeyValue to "Checked".
 */
namespace MelvoVio.ShopEdge.OM
{
	public class SortField : Field
	{
		public SortField() : base(null, null, null)
		{
		}

		public SortField(string displayName, string key) : base(displayName, key, null)
		{
		}

		public SortField(string displayName, string key, string keyValue) : base(displayName, key, keyValue)
		{
		}
	}
}
