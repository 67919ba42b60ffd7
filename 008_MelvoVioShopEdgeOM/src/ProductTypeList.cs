/*
 * ProductType-typed view over ObjectList; ReadXML keeps only products enabled for
 * Config.CurrentLocale and has each kept type read its own sections.
 */
using System;
using System.Collections;
using System.Xml;
using System.Xml.Serialization;

namespace MelvoVio.ShopEdge.OM
{
	public class ProductTypeList : ObjectList
	{
		public static Type ContainedObjectType
		{
			get
			{
				return typeof(ProductType);
			}
		}

		public ProductType this[int index]
		{
			get
			{
				return (ProductType) base[index];
			}
			set
			{
				base[index] = value;
			} // end set
		} // end indexer

		public ProductTypeList() :base()
		{
		}

		public ProductTypeList(ArrayList objects) :base(objects)
		{
		}

		public void ReadXML(XmlNode productsNode)
		{			
			string key, displayName, searchIndex;
			ProductType productType;
			
			foreach (XmlNode product in productsNode.ChildNodes)
			{
				if (product is XmlElement)
				{
					try
					{
						// With locale "us", a product needs us="1"; a missing us attribute makes
						// the Value access throw, and the catch skips that product.
						if (product.Attributes[Config.CurrentLocale].Value.Equals("1"))
						{
							key = product.Attributes["key"].Value;
							displayName = product.Attributes["display"].Value;
							searchIndex = product.Attributes["searchIndex"].Value;
						
							// The display attribute becomes the Name and searchIndex becomes the
							// Key. The type is added before its ReadXML runs, so if that read
							// throws, the type stays in the list with IsLoaded false.
							productType = new ProductType(displayName, searchIndex);
							Add(productType);
							productType.ReadXML(product);
							
						}
					}
					catch (Exception)
					{
					}
				}
			}
		}
	}
}
