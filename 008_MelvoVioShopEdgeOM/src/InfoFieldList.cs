/*
 * InfoField-typed view over ObjectList; ReadXML appends one InfoField per element child, taking
 * the display and fieldName attributes and leaving KeyValue null.
 */
using System;
using System.Collections;
using System.Xml;
using System.Xml.Serialization;

namespace MelvoVio.ShopEdge.OM
{
	public class InfoFieldList : ObjectList
	{
		public static Type ContainedObjectType
		{
			get
			{
				return typeof(InfoField);
			}
		}

		public InfoField this[int index]
		{
			get
			{
				return (InfoField) base[index];
			}
			set
			{
				base[index] = value;
			} // end set
		} // end indexer

		public InfoFieldList() :base()
		{
		}

		public InfoFieldList(ArrayList objects) :base(objects)
		{
		}

		public void ReadXML(XmlNode infoFieldsNode)
		{
			string displayName, key;
			
			foreach (XmlNode field in infoFieldsNode.ChildNodes)
			{
				if (field is XmlElement)
				{
					// Both attributes are required; a missing one throws uncaught and stops the
					// read, keeping the fields added so far.
					displayName = field.Attributes["display"].Value;
					key = field.Attributes["fieldName"].Value;
					
					Add(new InfoField(displayName, key));
				}
			}
		}
	}
}
