/*
 * SearchField-typed view over ObjectList; ReadXML appends one field per element child, and Reset
 * clears every field's KeyValue.
 */
using System;
using System.Collections;
using System.Xml;
using System.Xml.Serialization;

namespace MelvoVio.ShopEdge.OM
{
	public class SearchFieldList : ObjectList
	{
		public static Type ContainedObjectType
		{
			get
			{
				return typeof(SearchField);
			}
		}

		public SearchField this[int index]
		{
			get
			{
				return (SearchField) base[index];
			}
			set
			{
				base[index] = value;
			} // end set
		} // end indexer

		public SearchFieldList() :base()
		{
		}

		public SearchFieldList(ArrayList objects) :base(objects)
		{
		}

		public void ReadXML(XmlNode searchFieldsNode)
		{
			string keyValue;
			bool directSearch;
			string displayName, key;
			foreach (XmlNode field in searchFieldsNode.ChildNodes)
			{
				if (field is XmlElement)
				{
					try
					{
						// An absent value attribute leaves the field empty; a present one becomes
						// its preset value.
						keyValue = (field.Attributes["value"] == null) ? null : field.Attributes["value"].Value;
					}
					catch
					{
						keyValue = null;
					}

					try
					{
						// Convert.ToBoolean accepts only "true" or "false" in any case; "yes"
						// throws FormatException, and the field falls back to false.
						directSearch = (field.Attributes["directSearchField"] == null) ? false :Convert.ToBoolean(field.Attributes["directSearchField"].Value);
					}
					catch
					{
						directSearch = false;
					}

					// These two attributes are required; a missing one throws uncaught and stops
					// the read.
					displayName = field.Attributes["display"].Value;
					key = field.Attributes["paramName"].Value;

					Add(new SearchField(displayName, key, keyValue, directSearch));
				}
			}
		}

        public void Reset()
        {
            foreach (SearchField searchField in this)
            {
                // Preset values read from the XML are cleared too, and nothing restores them.
                searchField.KeyValue = null;
            }
        }

	}
}
