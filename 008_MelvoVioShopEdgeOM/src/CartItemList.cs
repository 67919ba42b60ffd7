/*
 * Typed list of CartItem objects over ObjectList, used by ShoppingCart; the indexer casts each
 * stored element back to CartItem, and ContainedObjectType reports that element type to callers.
 */
using System;
using System.Xml;
using System.Collections;

namespace MelvoVio.ShopEdge.OM
{
	public class CartItemList : ObjectList
	{
		#region Constructors
		public CartItemList() {}
		public CartItemList(ArrayList objects):
			base(objects){}
		#endregion
		
		#region Methods
		public void DataBind(XmlNode configDetails) {}
		#endregion

		#region Methods and Properties
		new public CartItem this[int index] 
		{
			get 
			{
				return (CartItem)base[index];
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
				return typeof(CartItem);
			}
		}
		#endregion
	}
}
