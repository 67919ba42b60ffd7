/*
 * Loads an RSS or RDF feed from a URL into an Rss20Channel. Read parses the URL directly. If that
 * fails with an XML, not-supported or web error, it falls back to readCleaned, which downloads the
 * text, strips line breaks, the encoding attribute and any DOCTYPE, and parses the string. Both
 * paths hand their reader to doRead. doRead finds the root element, then the first channel
 * element, and delegates to the RSS or RDF channel reader.
 */
using System;
using System.Xml;
using System.Text;
using System.Net;


namespace SmartRss {
	public class Rss20Reader
	{
        private  string _url = string.Empty;
        public  string Url {
            get {
                return _url;
            }
            set {
                _url = value;
            }
        }

        public Rss20Reader(string url)
        {
            this.Url = url;
        }

        private Rss20Channel readCleaned()
        {
            // GetHTMLFromUrl runs before the try, so anything it throws reaches the caller without
            // the SmartRssException mapping below.
            string content =Helper.GetHTMLFromUrl(_url);

            content = content.Replace("\n","");
            content = content.Replace("\r","");
            // Removes the encoding attribute so that it cannot name a different encoding from the
            // UTF8 context given to the parser. 10 is the length of encoding=", and the removal
            // includes the closing quote: version="1.0" encoding="ISO-8859-1" becomes
            // version="1.0" with a trailing space.
            int start = content.IndexOf("encoding=\"");
            int end;
            if (start>=0)   {
                end = content.IndexOf("\"",start+10);
                content = content.Remove(start,end-start+1);
            }
            // Drops the DOCTYPE up to its first '>'.
            start = content.IndexOf("<!DOCTYPE");
            if (start>=0) {
                end = content.IndexOf(">",start);
                content = content.Remove(start,end-start+1);
            }
            XmlTextReader reader = new XmlTextReader(content,System.Xml.XmlNodeType.Document,
                new XmlParserContext(null,null,null,System.Xml.XmlSpace.None,Encoding.UTF8));
            // A null resolver keeps the parser from fetching any external DTD or entities.
            reader.XmlResolver = null;
            try {
                return doRead(reader);
            }catch(XmlException) {
                throw new SmartRssException("Error in source xml.");
            }catch(NotSupportedException) {
                throw new SmartRssException("Unsupported Rss tag in source xml.");
            }catch(WebException e) {
                // e.Response is null when no HTTP reply arrived, and only then is the bare
                // exception message used.
                HttpWebResponse response = (HttpWebResponse) e.Response;
                if (response != null)
                    throw new SmartRssException("Http error - " + response.StatusCode.ToString() + " - " + response.StatusDescription + ".");
                throw new SmartRssException(e.Message);
            }finally{
                reader.Close();
            }
        }

        /// <summary>
        /// Each failure of the direct read triggers one full second download through readCleaned, whose
        /// errors surface as SmartRssException.
        /// </summary>
        public Rss20Channel Read() {
			//create an xmltextreader for the rss feed.
			XmlTextReader reader = new XmlTextReader(_url);
            reader.XmlResolver = null;
            try {
                return doRead(reader);
            }catch (XmlException){
                return readCleaned();
            }catch(NotSupportedException) {
                return readCleaned();
            }catch(WebException){
                return readCleaned();
            }finally{
                reader.Close();
            }
        }

        private Rss20Channel doRead(XmlTextReader reader)
        {
            try{
                int rssVer = 1;
                while(!reader.EOF) {
                    reader.Read();
                    // LocalName is tested before NodeType, so a closing rss or RDF tag is skipped;
                    // an RDF root selects the RDF channel reader.
                    if(reader.LocalName == "rss" || reader.LocalName == "RDF") {
                        if (reader.NodeType != XmlNodeType.Element)
                            continue;
                        if(reader.LocalName=="RDF") {
                            rssVer = 2;
                        }
                        while(!reader.EOF) {
                            reader.Read();
                            // Skips nodes until the first channel start tag; reaching the end of
                            // input without one throws.
                            if (reader.LocalName != "channel" || reader.NodeType != XmlNodeType.Element) {
                                if(!reader.EOF)
                                    continue;
                                throw new RssMissingElementException("Missing <channel> tag.");
                            }
                            Rss20Channel newChannel = new Rss20Channel();
                            // create a reader for the <channel></channel> contents
                            if (rssVer == 1) {
                                Rss20ChannelReader channelReader = new Rss20ChannelReader(reader );
                                newChannel = channelReader.Read();
                                // A channel without its own URL takes the URL it was loaded from.
                                if(newChannel.ChannelUrl == "")
                                    newChannel.ChannelUrl = this.Url;
                            }else if (rssVer == 2) {
                                RdfChannelReader channelReader = new RdfChannelReader(reader );
                                newChannel = channelReader.Read();
                                if(newChannel.ChannelUrl == "")
                                    newChannel.ChannelUrl = this.Url;
                            }
                            return newChannel;
                        }
                    }
                }
                throw new RssInvalidFeedException("Not a RSS/RDF document.");
            }catch{
                throw;
            }
		}
    }

}
