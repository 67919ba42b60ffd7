/*
 * Describes one cart item change, which XmlSerializer writes into the service namespace set on the
 * type.
 */
using System;
using System.Xml.Serialization;

namespace MelvoVio.ShopEdge.AmazonWSProvider
{
    [System.Xml.Serialization.XmlTypeAttribute(Namespace = "http://webservices.amazon.com/AWSECommerceService/2004-11-10")]
    public class CartModifyRequestItem {
        
        public CartModifyRequestItemAction Action;
        
        /// <summary>
        /// XmlSerializer writes Action only when this flag is true, and the flag itself is never
        /// serialized.
        /// </summary>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool ActionSpecified;
        
        public string CartItemId;
        
        [System.Xml.Serialization.XmlElementAttribute(DataType="nonNegativeInteger")]
        public string Quantity;
    }
}
