/*
 * Typed ObjectList of CustomerReview objects, built by Query.BuildProductReview; the hiding
 * indexer casts stored elements back to CustomerReview and ContainedObjectType names that element
 * type.
 */
using System;
using System.Collections;

namespace MelvoVio.ShopEdge.OM
{
	public class CustomerReviewList : ObjectList
	{
		#region Constructors
		public CustomerReviewList() {}

		public CustomerReviewList(ArrayList objects):
			base(objects){}
		#endregion
		
		#region Methods and Properties
		new public CustomerReview this[int index] 
		{
			get 
			{
				return (CustomerReview)base[index];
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
				return typeof(CustomerReview);
			}
		}
		#endregion
	}
}
