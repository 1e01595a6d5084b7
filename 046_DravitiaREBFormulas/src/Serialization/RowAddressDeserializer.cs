/*
 * Extracts the page/row address from columns 69-74 of an 80-character REB line: a four-character
 * page number, a one-character row and a one-character index. Each is kept as text and becomes
 * null when blank; columns 75-79 are not read.
 */
using System;

namespace Dravitia.REB.Formulas.Serialization
{
    public static class RowAddressDeserializer
    {
        public static RowAddress ReadAddress(string rebLine)
        {
            if (rebLine == null)
            {
                throw new ArgumentNullException(nameof(rebLine));
            }

            if (rebLine.Length != 80)
            {
                throw new ArgumentException("The line must be exactly 80 characters long", nameof(rebLine));
            }

            // Page Number
            var pageNumberString = rebLine.Substring(69, 4);

            // Position Number
            var positionNumberString = rebLine.Substring(73, 1);

            // Position Index
            var positionIndexString = rebLine.Substring(74, 1);

            return new RowAddress
            {
                PageNumber = String.IsNullOrWhiteSpace(pageNumberString) ? null : pageNumberString,
                RowNumber = String.IsNullOrWhiteSpace(positionNumberString) ? null : positionNumberString,
                Index = String.IsNullOrWhiteSpace(positionIndexString) ? null : positionIndexString
            };
        }
    }
}
