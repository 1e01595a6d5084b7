using System.Security;
namespace Calvobex.GoogleMap.Directions
{
    /// <summary>
    ///  This class defines an agency object that is part of the transit company.
    /// </summary>
    ///
    public class TransitAgency
    {
        #region Private
        private string _name = null;

        private string _phone = null;

        private string _url = null;
        #endregion
        /// <summary>
        /// 	The agency's name, e.g. Toei Subway.
        /// </summary>
        ///
        public string Name
        {
            get
            {
                return _name;
            }

            set
            {
                _name = value;
            }
        }

        /// <summary>
        /// 	The agency's localized phone number.
        /// </summary>
        ///
        public string Phone
        {
            get
            {
                return _phone;
            }

            set
            {
                _phone = value;
            }
        }

        /// <summary>
        /// 	The agency's URI, e.g.
        /// http://www.kotsu.metro.tokyo.jp/subway/.
        /// </summary>
        ///
        public string Url
        {
            get
            {
                return _url;
            }

            set
            {
                _url = value;
            }
        }

        /// <summary>
        /// Builds an agency from one delimited record, where level picks the separator so nested
        /// records do not split on their parent's separator.
        /// </summary>
        internal TransitAgency(string data, uint level)
        {
            // Fields are read by fixed position in the split data, so indexes 0, 2 and 5 must
            // match the layout the data is written in; a short array throws
            // IndexOutOfRangeException.
            string separator = StringParser.GetSeparator(level);
            string[] parts = StringParser.SplitData(data, separator);
            // A part equal to StringParser.NullValue stands for a missing value and becomes null;
            // any other part is unescaped before it is stored.
            Name = (parts[0] != StringParser.NullValue) ? parts[0].Unescape() : null;
            Phone = (parts[2] != StringParser.NullValue) ? parts[2].Unescape() : null;
            Url = (parts[5] != StringParser.NullValue) ? parts[5].Unescape() : null;
        }

        /// <summary>
        /// 	A TransitAgency object contains information about the transit agency and its properties.
        /// </summary>
        ///
        public TransitAgency(string name, string phone, string url)
        {
            Name = name;
            Phone = phone;
            Url = url;
        }
    }

}
