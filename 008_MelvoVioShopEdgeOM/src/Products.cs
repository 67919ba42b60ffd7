/*
 * Static registry of the product types loaded for the current locale, plus the key of the type
 * last searched. ReadXML replaces the list and must run before any other member, since the list is
 * null until then. Lookups match a ProductType by Key, except the info-field lookup, which matches
 * product group names. SaveState and SetSortOrder write into the shared field objects, and
 * BuildQuery turns a type's current state into a Query.
 */
using System;
using System.Xml.Serialization;
using System.Xml;

namespace MelvoVio.ShopEdge.OM
{
	public class Products
	{
        private static ProductTypeList productTypeList;
		private static string currentProductTypeName;

		public static ProductTypeList ProductList
		{
			get
			{
				return productTypeList;
			}
		}

        public static string CurrentProductTypeName
        {
            get
            {
                return currentProductTypeName;
            }
        }

		public static void ReadXML(XmlNode productsNode)
		{
			productTypeList = new ProductTypeList();			
			productTypeList.ReadXML(productsNode);
			return;
		}

		/// <summary>
		/// Values are assigned by position, so keyValues needs at least as many entries as the type
		/// has search fields. With 3 fields and {"a","b"}, the first two are set and the third
		/// throws IndexOutOfRangeException. If no type matches, nothing changes, not even the
		/// current type.
		/// </summary>
		public static void SaveState(string productTypeName, string[] keyValues)
		{
            foreach (ProductType productType in ProductList)
            {
                if (productType.Key.Equals(productTypeName))
                {
                    currentProductTypeName = productTypeName;
                    int i = 0;
                    foreach (SearchField searchField in productType.SearchFields)
                    {
                        // Writes into the type's own SearchField objects, so later lookups and
                        // queries see these values until Reset.
                        searchField.KeyValue = keyValues[i];
                        i++;
                    }
                    break;
                }
            }
            return;
		}

        /// <summary>
        /// Searches within the current type for items similar to one product, using a single ASIN
        /// field instead of the stored search values.
        /// </summary>
        public static Query GetSimilarQuery(string amazonProductId)
        {
            return Products.BuildQuery(currentProductTypeName, amazonProductId);
        }

        public static Query GetQuery()
		{            
		    return Products.BuildQuery(currentProductTypeName, null);
		}

		public static Query GetQuery(string productTypeName)
		{            
			return Products.BuildQuery(productTypeName, null);
		}

		public static SearchFieldList GetSearchFieldList(string productTypeName)
		{
			SearchFieldList retval = new SearchFieldList();
			foreach (ProductType productType in ProductList)
			{
				if (productType.Key.Equals(productTypeName))
				{
					// Returns the type's own list, not a new one, so changes made by the caller
					// alter the stored state; an unknown name gives an empty list.
					retval = productType.SearchFields;
					break;
				}
			}
			return retval;
		}

		public static SortFieldList GetSortFieldList(string productTypeName)
		{
			SortFieldList retval = new SortFieldList();
			foreach (ProductType productType in ProductList)
			{
				if (productType.Key.Equals(productTypeName))
				{
					retval = productType.SortFields;
					break;
				}
			}
			return retval;
		}

		/// <summary>
		/// The first type listing the group wins. The inner break only leaves the group loop and
		/// the Count check stops the outer one, so a matching type with no info fields lets the
		/// search go on, and a later match can replace it.
		/// </summary>
		public static InfoFieldList GetInfoFieldListByProductGroup(string productGroup)
		{			
			InfoFieldList infoFieldList = new InfoFieldList();
			foreach (ProductType productType in ProductList)
			{
				foreach (string prodGroup in productType.ProductGroup)
				{
					if (prodGroup.Equals(productGroup))
					{
						infoFieldList = productType.InfoFields;
						break;
					}
				}
                if (infoFieldList.Count != 0) break;
			}			
			
			return infoFieldList;
		}

        public static string SetSortOrder(string productTypeName, string sortOrder)
        {
            string retval = "";
            foreach (ProductType productType in ProductList)
            {
                if (productType.Key.Equals(productTypeName))
                {
                    foreach (SortField sortField in productType.SortFields)
                    {
                        // Matches on display name but records and returns the Key: display "Price"
                        // with key "price" returns "price". If nothing matches, every field is
                        // cleared, the sort order is left unchanged and "" is returned.
                        if (sortField.DisplayName.Equals(sortOrder))
                        {
                            retval = sortField.Key;
                            productType.CurrentSortOrder = sortField.Key;
                            sortField.KeyValue = "Checked";
                        }                        
                        else
                        {
                            sortField.KeyValue = null;
                        }                        
                    }
                    break;
                }
            }
            return retval;
        }

        public static void Reset()
        {
            foreach (ProductType productType in ProductList)
            {
                productType.Reset();
            }

            return;
        }

        private static Query BuildQuery(string productTypeName, string amazonProductId)
        {
            Query retval = new Query();    
            foreach (ProductType productType in ProductList)
            {
                if (productType.Key.Equals(productTypeName))
                {
                    // Each built query starts at page 1 and takes the type's current sort, so
                    // SetSortOrder or Reset must run before this to affect it. If no type matches,
                    // the Query is returned as its constructor left it.
                    retval.CurrentPage = 1;
                    retval.ProductTypeKey = productType.Key;
                    retval.CurrentSort = productType.CurrentSortOrder;
                    
                    if (amazonProductId != null)
                    {
                        retval.SearchSimilarItems = true;
                        SearchFieldList similarSearchFieldList = new SearchFieldList();
                        SearchField similarSearchField = new SearchField("ASIN", "ASIN", amazonProductId, true);
                        similarSearchFieldList.Add(similarSearchField);
                        retval.SearchFieldList = similarSearchFieldList;
                    }
                    else
                    {
                        retval.SearchFieldList = productType.SearchFields;
                    }
                    break;
                }
            }
            return retval;
        }

    }
}
