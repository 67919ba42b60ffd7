/*
 * Describes one product category: its display name, key, search, sort and info field lists, and
 * the product group names it covers. ReadXML fills these from the node's child sections and sets
 * IsLoaded. Reset restores the default sort and clears the search values. Products.BuildQuery
 * copies Key and CurrentSortOrder into each Query it builds.
 */
using System.Collections;
using System.Xml;

namespace MelvoVio.ShopEdge.OM
{
	public class ProductType
	{
		private string productTypeName;
		private string productTypeKey;
		private bool isLoaded;
		private SearchFieldList searchFields;
		private SortFieldList sortFields;		
		private InfoFieldList infoFields;
		
		private ArrayList productGroups = new ArrayList();
		private string currentSortOrder;

		public string CurrentSortOrder
		{
			get
			{
				return currentSortOrder;
			}
			set
			{
				currentSortOrder = value;
			}
		}

		public string Name
		{
			get
			{
				return productTypeName;
			}
		}

		public string Key
		{
			get
			{
				return productTypeKey;
			}
		}

		public bool IsLoaded
		{
			get
			{
				return isLoaded;
			}
		}

		public SearchFieldList SearchFields
		{
			get
			{
				return searchFields;
			}
		}

		public SortFieldList SortFields
		{
			get
			{
				return sortFields;
			}
		}

		public InfoFieldList InfoFields
		{
			get
			{
				return infoFields;
			}
		}
		
		public ArrayList ProductGroup
		{
			get
			{
				return productGroups;
			}
		}
		
		public ProductType(string productTypeName,  string productTypeKey)
		{
			this.productTypeName = productTypeName;
			this.productTypeKey = productTypeKey;
			this.searchFields = new SearchFieldList();
			this.sortFields = new SortFieldList();
			this.infoFields = new InfoFieldList();
			// Empty until a sortFields section is read.
			this.currentSortOrder = "";
		}

		public void ReadXML(XmlNode productNode)
		{
			string key;

			// Children with other names are ignored, and a repeated section appends to the same
			// list.
			foreach (XmlNode productChild in productNode.ChildNodes)
			{
				if (productChild is XmlElement)
				{
					if (productChild.Name == "searchFields")
					{
						this.searchFields.ReadXML(productChild);						
					}
					else if (productChild.Name == "sortFields")
					{
						this.sortFields.ReadXML(productChild);
						// Copied from the list after reading. If no entry was marked default, the
						// list's CurrentSort is still null, and null replaces the empty string
						// here.
						this.currentSortOrder = sortFields.CurrentSort;
					}
					else if (productChild.Name == "infoFields")
					{
						this.infoFields.ReadXML(productChild);
					}
					else if (productChild.Name == "productGroups")
					{
						foreach (XmlNode group in productChild.ChildNodes)
						{
							if (group is XmlElement)
							{
								key = group.Attributes["groupName"].Value;					
								this.productGroups.Add(key);
							}
						}
					}
				}
			}			
			// Set only after every section is read; if an attribute lookup throws first, IsLoaded
			// stays false.
			this.isLoaded = true;
		}

		public void Reset()
		{
            // SortFields.Reset returns the restored default key, which keeps this value in step
            // with the checked entry.
            this.currentSortOrder = this.SortFields.Reset();
            this.SearchFields.Reset();
        }
	}
}
