/*
 * SortField-typed view over ObjectList that also tracks the current and default sort keys. ReadXML
 * keeps entries enabled for Config.CurrentLocale and records the one marked default. Reset makes
 * that default the checked entry again and returns its key, which ProductType uses as its sort
 * order.
 */
using System;
using System.Collections;
using System.Xml;
using System.Xml.Serialization;

namespace MelvoVio.ShopEdge.OM
{
	public class SortFieldList : ObjectList
	{
		public static Type ContainedObjectType
		{
			get
			{
				return typeof(SortField);
			}
		}

		/// <summary>
		/// Null until an entry marked default is read; the setter changes it without touching the
		/// checked marks.
		/// </summary>
		private string currentSort;
		private string defaultSort = "";

		public string CurrentSort
		{
			get
			{
				return currentSort;
			}
            set
            {
                currentSort = value;
            }
		}

		public SortField this[int index]
		{
			get
			{
				return (SortField) base[index];
			}
			set
			{
				base[index] = value;
			} // end set
		} // end indexer

		public SortFieldList() :base()
		{
		}

		public SortFieldList(ArrayList objects) :base(objects)
		{
		}

		public void ReadXML(XmlNode sortFieldsNode)
		{
            string keyValue;
            string displayName, key;
			
			foreach (XmlNode field in sortFieldsNode.ChildNodes)
			{
				if (field is XmlElement)
				{
					try
					{
						// Same locale filter as for products: a missing locale attribute throws,
						// and the outer catch skips the entry silently.
						if (field.Attributes[Config.CurrentLocale].Value.Equals("1"))
						{
							try
							{
								keyValue = (field.Attributes["isDefault"] == null) ? null : field.Attributes["isDefault"].Value;
				
                                // Any non-empty isDefault counts, even "false", while an empty one
                                // stays "" rather than "Checked". If several entries qualify, the
                                // last one sets the current and default sort.
                                if ((keyValue != null) && (keyValue.Length != 0))
                                {
                                    keyValue = "Checked";
                                    this.currentSort = field.Attributes["sortValue"].Value;
                                    this.defaultSort = field.Attributes["sortValue"].Value;
                                }
							}
							catch
							{
								// Reached when sortValue is missing; the sortValue read below then
								// throws again, and the outer catch drops the entry.
								keyValue = null;
							}

							displayName = field.Attributes["display"].Value;
							key = field.Attributes["sortValue"].Value;
						
							Add(new SortField(displayName, key, keyValue));
						}
					}
					catch (Exception)
					{
					}
				}
			}
		}

		public string Reset()
		{
            this.currentSort = this.defaultSort;
            foreach (SortField sortField in this)
            {
                // With default "price", the "price" field becomes "Checked" and every other field
                // becomes null.
                if (!sortField.Key.Equals(this.defaultSort))
                {
                    sortField.KeyValue = null;
                }
                else
                {
                    sortField.KeyValue = "Checked";
                }
            }
            return currentSort;
		}

	}
}
