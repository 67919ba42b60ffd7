/*
 * Maps a number with units to XML: Units becomes an attribute and Value becomes the element's text
 * content.
 */
using System.Xml.Serialization;

namespace MelvoVio.ShopEdge.AmazonWSProvider
{
    [System.Xml.Serialization.XmlTypeAttribute(Namespace = "http://webservices.amazon.com/AWSECommerceService/2004-11-10")]
    public class FloatWithUnits {
        
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string Units;
        
        [System.Xml.Serialization.XmlTextAttribute()]
        public float Value;
    }
}
