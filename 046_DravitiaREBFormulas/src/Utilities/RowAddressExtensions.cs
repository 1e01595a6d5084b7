/*
 * Computes the address that follows a given page/row address. Rows advance from A to Z on a page;
 * after Z, or on request, numbering moves to row A of the next page, always with index "0".
 */
using System;
using System.Globalization;
using System.Linq;

namespace Dravitia.REB.Formulas.Utilities
{
    public static class RowAddressExtensions
    {
        public static RowAddress GetNewNextHigher(this RowAddress rowAddress, bool incrementPageNumber = false)
        {
            // A null address or a blank page number starts at page 0001, row A.
            if (string.IsNullOrWhiteSpace(rowAddress?.PageNumber))
            {
                return new RowAddress
                {
                    PageNumber = "0001",
                    RowNumber = "A",
                    Index = "0"
                };
            }

            // The page number must be numeric or int.Parse throws; it is written back zero-padded
            // to four digits.
            var currentPageNumber = int.Parse(rowAddress.PageNumber, CultureInfo.InvariantCulture);
            if (incrementPageNumber)
            {
                return new RowAddress
                {
                    PageNumber = $"{currentPageNumber + 1:0000}",
                    RowNumber = "A",
                    Index = "0"
                };
            }

            var newRow = new RowAddress();
            // Requires a non-empty RowNumber. For example, page "0003" row "Z" wraps to row "A" on
            // page "0004", while row "C" becomes "D" on "0003".
            newRow.RowNumber = new[] { rowAddress.RowNumber }.Select(GetNextRowNumber).First();
            if (newRow.RowNumber == "A")
            {
                newRow.PageNumber = $"{currentPageNumber + 1:0000}";
            }
            else
            {
                newRow.PageNumber = $"{currentPageNumber:0000}";
            }
            newRow.Index = "0";
            return newRow;
        }

        private static string GetNextRowNumber(string rowNumber)
        {
            char letterToIncrement = rowNumber[0];
            if (letterToIncrement == 'Z')
            {
                return "A";
            }

            return ((char)(letterToIncrement + 1)).ToString();
        }
    }
}
