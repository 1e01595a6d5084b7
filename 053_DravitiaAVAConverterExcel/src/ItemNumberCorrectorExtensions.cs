using System.Text.RegularExpressions;

namespace Dravitia.AVA.Converter.Excel
{
    public static class ItemNumberCorrectorExtensions
    {

        /// <summary>
        /// Common source of errors.
        /// An item number must only consist out of letters, numbers and single dots (".")
        /// </summary>
        public static string ReplaceNonItemNumberCharactersWithUnderscoreOrZero(this string itemNumber)
        {
            // Null input stays null so callers can pass optional item numbers through.
            if (itemNumber == null)
            {
                return null;
            }

            // Spaces become "0" before the regex runs, so " 1" turns into "01" rather than "_1".
            itemNumber = itemNumber.Replace(" ", "0");
            // Every character other than letters, digits, dot and underscore becomes "_", e.g.
            // "01-2" becomes "01_2".
            return Regex.Replace(itemNumber, @"[^_a-zA-Z0-9.]", "_");
        }
    }
}
