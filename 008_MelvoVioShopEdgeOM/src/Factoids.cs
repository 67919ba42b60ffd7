/*
 * Static holder for the loaded fact list and for a data-source string that nothing here reads.
 * ReadXML must run before FactList or GetFact, since the list is null until then.
 */
using System;
using System.Xml.Serialization;
using System.Xml;

namespace MelvoVio.ShopEdge.OM
{
	public class Factoids
	{
		private static FactoidList factoidList;
		private static string dataSource;

		public static string DataSource
		{
			get
			{
                return Factoids.dataSource;
			}
			set
			{
                Factoids.dataSource = value;
			}
		}

		public static FactoidList FactList
		{
			get
			{
				return Factoids.factoidList;
			}
		}

		public static void ReadXML(XmlNode factoidsNode)
		{
			factoidList = new FactoidList();			
			factoidList.ReadXML(factoidsNode);
			return;
		}

		public static Factoid GetFact()
		{
		    Random randomizer = new Random();
			// Next(0, Count) yields 0 to Count-1, so with 3 facts the index is 0, 1 or 2; an empty
			// list gives index 0 and the indexer throws.
			return factoidList[randomizer.Next(0, factoidList.Count)];			
		}

	}
}
