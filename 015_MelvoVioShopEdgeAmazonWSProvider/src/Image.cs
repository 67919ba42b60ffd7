/*
 * Describes an image by its URL, plus a height and width that each carry a number with a units
 * attribute.
 */
using System.Xml.Serialization;

namespace MelvoVio.ShopEdge.AmazonWSProvider
{
    [System.Xml.Serialization.XmlTypeAttribute(Namespace = "http://webservices.amazon.com/AWSECommerceService/2004-11-10")]
    public class Image {
        
        public string URL;
        
        public FloatWithUnits Height;
        
        public FloatWithUnits Width;
        
        public string IsVerified;
    }
}
