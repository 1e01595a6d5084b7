using System.Security;
namespace Calvobex.GoogleMap.Directions
{
    /// <summary>
    ///  This class defines a fare.
    /// </summary>
    ///
    public class TransitFare
    {
        #region Private
        private string _currency = null;

        private double? _value = null;
        #endregion
        /// <summary>
        /// 	The currency in which the fare is expressed.
        /// </summary>
        ///
        public string Currency
        {
            get
            {
                return _currency;
            }

            set
            {
                _currency = value;
            }
        }

        /// <summary>
        /// 	The monetary value of the fare.
        /// </summary>
        ///
        public double? Value
        {
            get
            {
                return _value;
            }

            set
            {
                _value = value;
            }
        }

        /// <summary>
        /// Builds a fare from one delimited record at the given nesting level.
        /// </summary>
        internal TransitFare(string data, uint level)
        {
            // Currency sits at index 0 and value at index 2, so the data must have at least three
            // parts.
            string separator = StringParser.GetSeparator(level);
            string[] parts = StringParser.SplitData(data, separator);
            Currency = (parts[0] != StringParser.NullValue) ? parts[0].Unescape() : null;
            // A NullValue part leaves Value null, which keeps a missing fare apart from a fare of
            // zero.
            Value = (parts[2] != StringParser.NullValue) ? (double?)StringParser.ParseDouble(parts[2]) : null;
        }

        /// <summary>
        /// 	A TransitFare object contains information about the fare and its properties.
        /// </summary>
        ///
        public TransitFare(string currency, double? value)
        {
            Currency = currency;
            Value = value;
        }
    }

}
