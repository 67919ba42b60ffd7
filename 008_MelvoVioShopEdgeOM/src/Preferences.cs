/*
 * Static, process-wide store of the user's chosen product type, locale, three search field values,
 * sort field and zip code. Each property is a plain get and set over its field, with no validation
 * and no saving or loading here, so every value is null until assigned.
 */
namespace MelvoVio.ShopEdge.OM
{
	public class Preferences
	{
		private static string productTypeValue;
        /// <summary>
        /// Separate from Config.CurrentLocale: setting this does not change the locale used to
        /// filter products and sort fields.
        /// </summary>
        private static string localeValue;
        /// <summary>
        /// The search values sit in three fixed slots rather than a list, so at most three can be
        /// held.
        /// </summary>
        private static string firstSearchFieldValue;
        private static string secondSearchFieldValue;
        private static string thirdSearchFieldValue;
        private static string sortFieldValue;
        /// <summary>
        /// Held as a string, so leading zeros survive and no format is checked.
        /// </summary>
        private static string zipCodeValue;

        public static string ProductTypeValue
        {
            get
            {
                return productTypeValue;
            }
            set
            {
                productTypeValue = value;
            }
        }

        public static string LocaleValue
        {
            get
            {
                return localeValue;
            }
            set
            {
                localeValue = value;
            }
        }

        public static string FirstSearchFieldValue
        {
            get
            {
                return firstSearchFieldValue;
            }
            set
            {
                firstSearchFieldValue = value;
            }
        }

        public static string SecondSearchFieldValue
        {
            get
            {
                return secondSearchFieldValue;
            }
            set
            {
                secondSearchFieldValue = value;
            }
        }

        public static string ThirdSearchFieldValue
        {
            get
            {
                return thirdSearchFieldValue;
            }
            set
            {
                thirdSearchFieldValue = value;
            }
        }

        public static string SortFieldValue
        {
            get
            {
                return sortFieldValue;
            }
            set
            {
                sortFieldValue = value;
            }
        }

        public static string ZipCodeValue
        {
            get
            {
                return zipCodeValue;
            }
            set
            {
                zipCodeValue = value;
            }
        }




	}
}
