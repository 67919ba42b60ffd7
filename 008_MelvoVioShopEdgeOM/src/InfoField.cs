/*
 * Field used for product info; each constructor passes its arguments straight to Field, with
 * omitted ones as null.
 */
namespace MelvoVio.ShopEdge.OM
{
	public class InfoField : Field
	{
		public InfoField() : base(null, null, null)
		{
		}

		public InfoField(string displayName, string key) : base(displayName, key, null)
		{
		}

		public InfoField(string displayName, string key, string keyValue) : base(displayName, key, keyValue)
		{
		}
	}
}
