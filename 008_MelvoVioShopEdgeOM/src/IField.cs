/*
 * Contract for a named field with a display name, lookup key and editable value.
 */
namespace MelvoVio.ShopEdge.OM
{
	public interface IField
	{
		string DisplayName{get;}

		string Key{get;}
		
		string KeyValue{get; set;}
	}
}
