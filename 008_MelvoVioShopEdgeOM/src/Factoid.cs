/*
 * Holds one fact: an integer id, a title and the fact text, all set once by the constructor and
 * exposed only through getters; FactoidList.ReadXML creates these from XML attributes.
 */
using System.Xml.Serialization;

namespace MelvoVio.ShopEdge.OM
{
	public class Factoid
	{
        private int factID;
        private string title;
        private string fact;

        public int ID
        {
            get
            {
                return factID;
            }
        }

	    public string Title
		{
			get
			{
                return title;
			}
		} 
		
		public string Fact
		{
			get
			{
				return fact;
			}
		} 
				
		public Factoid(int id, string title, string fact)
		{
            this.factID = id;
			this.title = title;
			this.fact = fact;
		} 
	} 
}
