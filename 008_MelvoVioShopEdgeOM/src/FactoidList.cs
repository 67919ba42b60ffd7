/*
 * Factoid-typed view over ObjectList's ArrayList: the indexer casts stored objects back to
 * Factoid, and ReadXML appends one Factoid for each element child of a node.
 */
using System;
using System.Collections;
using System.Xml.Serialization;
using System.Xml;

namespace MelvoVio.ShopEdge.OM
{
	public class FactoidList : ObjectList
	{
		public static Type ContainedObjectType
		{
			get
			{
				return typeof(Factoid);
			}
		}

		public Factoid this[int index]
		{
			get
			{
				// Throws InvalidCastException if something other than a Factoid was stored through
				// the base Add(object).
				return (Factoid) base[index];
			}
			set
			{
				base[index] = value;
			} // end set
		} // end indexer

		public FactoidList() :base()
		{
		}

		public FactoidList(ArrayList objects) :base(objects)
		{
		}

		public void ReadXML(XmlNode factsNode)
		{
            int factID;
            string factTitle, factText;
            Factoid factoid;
			// Entries are appended, not replaced; Factoids.ReadXML avoids duplicates by starting
			// from a new list.
			foreach (XmlNode quote in factsNode.ChildNodes)
			{
				if (quote is XmlElement)
				{
                    // The id, title and text attributes are required, and id must be an integer;
                    // otherwise the exception escapes and the facts read so far remain.
                    factID = Convert.ToInt32(quote.Attributes["id"].Value);
                    factTitle = quote.Attributes["title"].Value;
                    factText = quote.Attributes["text"].Value;

                    factoid = new Factoid(
                        factID,
                        factTitle,
                        factText
						);

					Add(factoid);
				}
			}
		}

	} // end FactoidList
} // end namespace OM
