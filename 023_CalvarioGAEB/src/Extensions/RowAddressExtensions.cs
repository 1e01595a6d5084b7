/*
 * Fills a RowAddress from a compact string whose first four characters are the page number, the
 * fifth is the row number and the sixth is the index. The passed instance is changed in place and
 * also returned, so a call can be written as FromString(new RowAddress(), text).
 */
using Dravitia.REB.Formulas;
using System;

namespace Calvario.GAEB.Extensions
{
    internal static class RowAddressExtensions
    {
        public static RowAddress FromString(this RowAddress rowAddress, string rowAddressString)
        {
            if (string.IsNullOrWhiteSpace(rowAddressString))
            {
                throw new ArgumentException($"\"{nameof(rowAddressString)}\" darf nicht NULL oder ein Leerraumzeichen sein.", nameof(rowAddressString));
            }
            // Characters after the sixth are ignored, and a null, empty or whitespace string is
            // rejected by the check above.
            if (rowAddressString.Length < 6)
            {
                throw new FormatException($"\"{nameof(rowAddressString)}\" muss mindestes 6 Zeichen lang sein");
            }
            // For example, "1234AB" gives PageNumber "1234", RowNumber "A" and Index "B".
            rowAddress.PageNumber = rowAddressString.Substring(0, 4);
            rowAddress.RowNumber = rowAddressString.Substring(4, 1);
            rowAddress.Index = rowAddressString.Substring(5, 1);
            return rowAddress;
        }
    }
}
