using System.Globalization;
using System.Text.RegularExpressions;

namespace Dravitia.REB.Formulas
{
    /// <summary>
    /// A value field of a REB formula row: either a number or the address of another row
    /// (page, row letter, optional index, e.g. "12A1"), whose result it stands for.
    /// </summary>
    public class REBNumericalOrAddress
    {
        private static readonly Regex AddressPattern = new Regex(@"^(\d{1,4})([A-Z])(\d?)$");

        private readonly decimal? _number;
        private readonly string _address;

        public REBNumericalOrAddress() { }

        /// <summary>
        /// Reads a field as written in a REB line; a blank or unreadable field has no value.
        /// </summary>
        public REBNumericalOrAddress(string value)
        {
            var trimmed = value?.Trim();
            if (string.IsNullOrEmpty(trimmed))
            {
                return;
            }
            if (AddressPattern.IsMatch(trimmed))
            {
                _address = trimmed;
            }
            else if (decimal.TryParse(trimmed.Replace(',', '.'), NumberStyles.Number, CultureInfo.InvariantCulture, out var number))
            {
                _number = number;
            }
        }

        public bool HasValue => _number.HasValue || _address != null;

        /// <summary>
        /// The number with a decimal point, or the address as written.
        /// </summary>
        public string ToCultureInvariantString()
        {
            return _address ?? _number?.ToString(CultureInfo.InvariantCulture) ?? string.Empty;
        }

        /// <summary>
        /// Right-aligned in a field of the given width; a number too wide for it loses decimals.
        /// </summary>
        public string ToREBDA11String(int length)
        {
            var text = ToCultureInvariantString();
            if (_number.HasValue)
            {
                for (var decimals = 3; text.Length > length && decimals >= 0; decimals--)
                {
                    text = decimal.Round(_number.Value, decimals).ToString(CultureInfo.InvariantCulture);
                }
            }
            return text.PadLeft(length).Substring(text.Length > length ? text.Length - length : 0, length);
        }

        /// <summary>
        /// Turns a reference such as "12A3" into the key form of <see cref="RowAddress.ToString"/>
        /// ("0012A3"); returns null when the text is no address.
        /// </summary>
        public static string ParseREBAddress(string address)
        {
            var match = AddressPattern.Match(address?.Trim() ?? string.Empty);
            if (!match.Success)
            {
                return null;
            }
            return new RowAddress
            {
                PageNumber = match.Groups[1].Value,
                RowNumber = match.Groups[2].Value,
                Index = match.Groups[3].Value
            }.ToString();
        }
    }
}
