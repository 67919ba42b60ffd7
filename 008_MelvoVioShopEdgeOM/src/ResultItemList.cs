/*
 * Typed ObjectList of ResultItem objects that BuildSearchResults fills and returns inside a
 * SearchResult; the indexer casts stored elements back to ResultItem, and ContainedObjectType
 * names that type.
 */
using System;
using System.Xml;
using System.Collections;

namespace MelvoVio.ShopEdge.OM
{
	public class ResultItemList : ObjectList
	{		
		#region Constructors
		public ResultItemList() {}

		public ResultItemList(XmlNode dataSource) {}

		public ResultItemList(ArrayList objects):
			base(objects){}
		#endregion
		
		#region Methods and Properties
		new public ResultItem this[int index] 
		{
			get 
			{
				return (ResultItem)base[index];
			}
			set 
			{
				base[index] = value;
			}
		}

		public static Type ContainedObjectType
		{
			get
			{
				return typeof(ResultItem);
			}
		}
		#endregion
	}
}
