/*
 * Turns the XML of one feed item into an Rss20Item by pulling nodes from a reader it shares with
 * its caller. The caller positions the reader inside an item, and Read consumes nodes up to and
 * including the closing item tag, so the caller's next read starts after it. Elements are matched
 * by local name through a lookup table, each filling one field. Afterwards an empty title is
 * filled from the description, and an empty guid from the title.
 */
using System;
using System.Xml;
using System.Collections;
using SmartRss;

namespace SmartRss {
    public class Rss20ItemReader {

        private XmlTextReader _reader;

        public Rss20ItemReader( XmlTextReader reader ) { 
            this._reader = reader;
        }

        public Rss20Item Read() {
            
            Rss20Item newItem = new Rss20Item();
            try{
                // Maps local names to switch cases. The key is the local name, so a prefixed
                // element such as dc:creator or dc:date lands on the same case as the plain name;
                // unknown names give null and are skipped.
                Hashtable vNameTable = new Hashtable(24,0.5f);
                vNameTable.Add("title",0);
                vNameTable.Add("link",1);
                vNameTable.Add("description",2);
                vNameTable.Add("author",3);
                vNameTable.Add("creator",4);
                vNameTable.Add("guid",5);
                vNameTable.Add("pubDate",6);
                vNameTable.Add("date",7);
                vNameTable.Add("encoded",8);
                vNameTable.Add("desFileName",9);
                vNameTable.Add("enclosure",10);
                vNameTable.Add("isRead",11);

                // ReadString inside a case moves the reader past that element's text, so the next
                // Read continues after the element.
                while(!_reader.EOF) {
                    _reader.Read();
                    //if it's the end of item -> break;
                    if (_reader.LocalName == "item" && _reader.NodeType == XmlNodeType.EndElement)
                        break;

                    // Only start tags are matched; text, whitespace and other end tags are passed
                    // over here.
                    if (_reader.NodeType != XmlNodeType.Element)
                        continue;

                    string vCurLocalName = _reader.LocalName;
                    if (vNameTable[vCurLocalName]!=null) {
                        switch ((int)vNameTable[vCurLocalName]) {
                            //title
                            case 0:
                                newItem.Title = Helper.CleanupString(HttpUtility.HtmlDecode(_reader.ReadString().Trim()));
                                break;
                            //link
                            case 1:
                                newItem.Link = HttpUtility.UrlDecode(_reader.ReadString().Trim());
                                break;
                            //description
                            case 2:
                                newItem.Description = HttpUtility.HtmlDecode(_reader.ReadString());
                                break;
                            //author or creator
                            case 3:
                            case 4:
                                newItem.Author = Helper.CleanupString(HttpUtility.HtmlDecode(_reader.ReadString().Trim()));
                                break;
                            //guid
                            case 5:
                                newItem.Guid = HttpUtility.UrlDecode(_reader.ReadString().Trim());
                                break;
                            //pubDate or date
                            case 6:
                            case 7:
                                // pubDate and date both write PubDate, so whichever comes last in
                                // the item wins; NoPubDate is cleared only when one of them is
                                // found.
                                newItem.PubDate = Helper.ParseDateTime(_reader.ReadString());
                                newItem.NoPubDate = false;
                                break;
                            //encoded. covers the 2RDF encoded bit..
                            case 8:
                                // Only content:encoded is taken, and continue moves on to the next
                                // node of the while loop. When taken, it replaces whatever
                                // Description held so far.
                                if(_reader.Prefix != "content")
                                    continue;
                                newItem.Description = HttpUtility.HtmlDecode(_reader.ReadString());
                                break;
                            case 9:
                                newItem.DesFileName = _reader.ReadString();
                                break;
                            case 10:
                                // An enclosure is kept only with at least three attributes, a url,
                                // a type of exactly audio/mpeg and a length that parses to a
                                // positive number. Any failed test leaves Enclosure unset.
                                if(_reader.AttributeCount<3 ) break;
                                string url = _reader.GetAttribute("url");
                                if(url==null) break;
                                string type = _reader.GetAttribute("type");
                                if(type== null || type !="audio/mpeg") break;
                                string lengthString = _reader.GetAttribute("length");
                                if(lengthString==null || lengthString =="") break;
                                long length = 0;
                                // A length that does not parse leaves 0, so "abc" and "-5" are
                                // both rejected by the check below.
                                try{
                                    length = Int64.Parse(lengthString);
                                }catch {}
                                if(length<=0) break;
                                newItem.Enclosure = new Enclosure(url,type,length);
                                break;
                            case 11:
                                // Boolean.Parse accepts true or false in any letter case and
                                // throws on other text, which leaves Read through the rethrow
                                // below.
                                newItem.IsRead = Boolean.Parse(_reader.ReadString());
                                break;
                            default:
                                continue;
                        }
                    }
                }

                // If there's no <title>, use the start of <description>
                // If there is a title, but it's blank.. use description..
                if (newItem.Title =="") {
                    // Example: a 30-character description gives its first 22 characters plus
                    // "...", 25 characters in all; a description of 22 characters or fewer is
                    // copied whole.
                    if (newItem.Description.Length > 22) {
                        newItem.Title = newItem.Description.Substring(0,22)+"...";
                    } else {
                        newItem.Title = newItem.Description;
                    }
                }

                // If there's no guid, substitute title.
                if (newItem.Guid == "") {
                    // This runs after the title fallback, so an item with neither a title nor a
                    // guid gets a guid taken from its description.
                    newItem.Guid = newItem.Title;
                }

                return newItem;
            } catch {
                throw;
            }
        }
    }
}
