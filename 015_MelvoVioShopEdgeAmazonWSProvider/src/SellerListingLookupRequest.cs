/*
 * Names a seller listing to look up by Id, with an optional IdType and any number of response
 * groups.
 */
using System.Xml.Serialization;

namespace MelvoVio.ShopEdge.AmazonWSProvider
{
    [System.Xml.Serialization.XmlTypeAttribute(Namespace = "http://webservices.amazon.com/AWSECommerceService/2004-11-10")]
    public class SellerListingLookupRequest {
        
        public string Id;
        
        public SellerListingLookupRequestIdType IdType;
        
        /// <summary>
        /// XmlSerializer writes IdType only when this flag is true.
        /// </summary>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool IdTypeSpecified;
        
        /// <summary>
        /// Each array entry is written as its own ResponseGroup element, with no wrapping element.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute("ResponseGroup")]
        public string[] ResponseGroup;
    }
}
