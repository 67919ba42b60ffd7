namespace MelvoVio.ShopEdge.AmazonWSProvider.Services
{
    /// <Summary>
    ///     this class holds the service url types
    /// </Summary>
    public class ServicePreferences
    {
        /// <summary>
        /// Static fields, so one locale and URL is shared by every service object in the process.
        /// </summary>
        private static string       locale;
        private static string       serviceUrl;
        private static string       usServiceUrl = "http://soap.amazon.com/onca/soap?Service=AWSECommerceService";
        private static string       ukServiceUrl = "http://soap.amazon.co.uk/onca/soap?Service=AWSECommerceService";
        private static string       caServiceUrl = "http://soap.amazon.ca/onca/soap?Service=AWSECommerceService";

        /// <summary>
        ///     gives the service url for Amazon Web Services, this is based on the pattern (http://tackle.amazon.com/onca/soap?Service=AWSECommerceService)
        ///     further reading on this can be found at http://www.amazon.com/gp/aws/landing.html
        /// </summary>

        public static string ServiceUrl { 
            // Services read this on every call, so it must be set, directly or through Locale,
            // before the first request.
            set { serviceUrl = value; } 
            get { return serviceUrl; }
        }//ServiceUrl

        /// <summary>
        /// sets the locale to either "amazon.com (us)", "amazon.co.uk (uk)" or "amazon.co.ca (ca)"
        /// <summary>
        public static string Locale {
            set { 
                locale              = value;
                // Unknown locale values leave ServiceUrl unchanged; they do not clear it.
                switch(locale){
                    case "us":
                        ServiceUrl = usServiceUrl;
                        break;
                    case "uk":
                        ServiceUrl = ukServiceUrl;
                        break;
                    case "ca":
                        ServiceUrl = caServiceUrl;
                        break;
                }//switch
            }
        }//Locale
    }//class
}//namespace
