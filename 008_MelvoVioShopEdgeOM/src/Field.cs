/*
 * Base for the search, sort and info fields. Display name and key are fixed at construction, while
 * KeyValue stays settable so the lists can mark or fill it at run time. The shorter constructors
 * chain to the full one, leaving omitted parts null.
 */
namespace MelvoVio.ShopEdge.OM
{
	public abstract class Field : IField
	{
		private string displayName;
		private string key;
		private string keyValue;
		public string DisplayName
		{
			get
			{
				return displayName;
			}
		}

		public string Key
		{
			get
			{
				return key;
			}
		}

		public string KeyValue
		{
			get
			{
				return keyValue;
			}
            set
            {
                keyValue = value;
            }
		}

		public Field() : this(null, null)
		{
		}

		public Field(string displayName, string key) : this(displayName, key, null)
		{
		}
		
		public Field(string displayName, string key, string keyValue)
		{
			this.displayName = displayName;
			this.key = key;
			this.keyValue = keyValue;
		}
	}
}
