/*
 * Declares five exception types, each passing only a message to System.Exception. The feed readers
 * throw RssMissingElementException, RssInvalidFeedException and SmartRssException, and since none
 * adds data, callers can tell them apart only by type.
 */
using System; 

namespace SmartRss {
    public class RssInvalidFeedException : System.Exception {
        public RssInvalidFeedException(string msg):base(msg) {
        }
    }
    public class RssInvalidVersionException : System.Exception {
        public RssInvalidVersionException(string msg):base(msg) {
        }
    }
    public class RssMissingElementException : System.Exception {
        public RssMissingElementException(string msg):base(msg) {
        }
    }
    public class SmartRssInvalidFeedException : System.Exception {
        public SmartRssInvalidFeedException(string msg):base(msg) {
        }
    }
    public class SmartRssException : System.Exception {
        public SmartRssException(string msg):base(msg) {
        }
    }
}
