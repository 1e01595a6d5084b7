/*
 * Turns one 80-character REB line of record type 11 into either a TextRow or a QuantityTakeoffRow,
 * chosen by the mark in column 12. It then sets the fields both kinds share: item number, subtotal
 * index and page/row address. The length and record-type checks run before any field is cut out.
 */
using System;

namespace Dravitia.REB.Formulas.Serialization
{
    public static class REBRowDeserializer
    {
        public static QuantityTakeoffRowBase ReadSingleRow(string rebLine)
        {
            if (rebLine == null)
            {
                throw new ArgumentNullException(nameof(rebLine));
            }

            if (rebLine.Length != 80)
            {
                throw new ArgumentException($"Line must be 80 characters long, actual length was: {rebLine?.Length}{Environment.NewLine}Line:{rebLine}", nameof(rebLine));
            }

            if (rebLine.Substring(0, 2) != "11")
            {
                throw new ArgumentException("Line must be of line type 11", nameof(rebLine));
            }

            // Item number
            var itemNumberString = rebLine.Substring(2, 9).TrimEnd();

            // Subtotals
            var subtotalSign = rebLine.Substring(11, 1);

            // Row Mark
            var mark = RowMarkDeserializer.ReadMark(rebLine);

            var row = mark == QuantityTakeoffRowMark.TextRow
                ? (QuantityTakeoffRowBase)ReadAsTextRow(rebLine)
                : FormulaRowDeserializer.ReadNonTextRow(rebLine);

            row.ItemNumber = String.IsNullOrWhiteSpace(itemNumberString) ? null : itemNumberString;
            row.SubtotalIndex = String.IsNullOrWhiteSpace(subtotalSign) ? null : subtotalSign;

            // Page and Row address
            row.Address = RowAddressDeserializer.ReadAddress(rebLine);

            return row;
        }

        private static TextRow ReadAsTextRow(string rebLine)
        {
            // A text row reads columns 13-68 as one 56-character text, the same span a calculation
            // row splits into annotation, sign, factor and formula.
            var description = rebLine.Substring(13, 56);

            return new TextRow
            {
                Text = description?.Trim()
            };
        }
    }
}
