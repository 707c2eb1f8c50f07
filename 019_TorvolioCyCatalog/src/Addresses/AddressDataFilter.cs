using System;
using System.Collections.Generic;
using System.Windows.Forms;

namespace Torvolio.CyCatalog.Addresses
{
    /// <summary>
    /// This class contains all relevant enums and informations to determine the search parameters
    /// in the address catalog component and to provide filter informations
    /// </summary>
    public class AddressDataFilter
    {
        private List<string> strFederalStates = new List<string>();

        private PostalCodeSearchOption postalCodeSearchOption;
        /// <summary>
        /// The defaults cover the whole five-digit range, so a filter with no bounds set matches
        /// every postal code.
        /// </summary>
        private string[] strPostalCodeRange = new string[] { "00000", "99999" };
        private BusinessSegmentInfo businessSegmentInfo = new BusinessSegmentInfo();
        private string name;

        /// <summary>
        /// A collection of federal states each one in a item
        /// </summary>
        public List<string> FederaleStates
        {
            get => strFederalStates;
            set => strFederalStates = value;
        }

        /// <summary>
        /// Searchvalue. Lower bound of the postal code range. Shorter values are
        /// padded with leading zeros to five digits.
        /// </summary>
        public string PostalCodeMin
        {
            get => strPostalCodeRange[0];
            set
            {
                // The codes are compared as strings, so padding to five digits keeps the string
                // order the same as the numeric order. For example, "800" becomes "00800". Longer
                // values are not shortened, and a null value throws on Length.
                strPostalCodeRange[0] = value;
                //always make  a five digit postal code (insert leading zeros)
                while (strPostalCodeRange[0].Length < 5)
                {
                    strPostalCodeRange[0] = strPostalCodeRange[0].Insert(0, "0");
                }
            }
        }

        /// <summary>
        /// Searchvalue. Upper bound of the postal code range. Shorter values are
        /// padded with leading zeros to five digits.
        /// </summary>
        public string PostalCodeMax
        {
            get => strPostalCodeRange[1];
            set
            {
                // Padding matches the lower bound. For example, "1234" becomes "01234", which
                // sorts below "12340".
                strPostalCodeRange[1] = value;
                //always make  a five digit postal code (insert leading zeros)
                while (strPostalCodeRange[1].Length < 5)
                {
                    strPostalCodeRange[1] = strPostalCodeRange[1].Insert(0, "0");
                }
            }
        }

        /// <summary>
        /// Searchvalue. BusinessInfo must match this businessSegmentInfo value pair
        ///      city code
        ///      dealer code
        ///      sales area code
        /// </summary>
        public BusinessSegmentInfo BusinessFilter
        {
            get => businessSegmentInfo;
            set => businessSegmentInfo = value;
        }

        /// <summary>
        /// Searchvalue. Search addresses containing this customer's name
        /// </summary>
        public string Name
        {
            get => name;
            set => name = value;
        }

        /// <summary>
        /// Enum providing the different search option for the postal code
        /// </summary>
        public PostalCodeSearchOption PostalCodeSearchOptions
        {
            get => postalCodeSearchOption;
            set => postalCodeSearchOption = value;
        }
    }
}
