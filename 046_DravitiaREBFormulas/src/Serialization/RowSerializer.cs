/*
 * Writes a row back into an 80-character type-11 REB line by yielding fixed-width segments in
 * column order and concatenating them. Both row kinds share the leading item number, subtotal
 * index and mark segments, and the trailing address and five spaces. In between, a calculation row
 * has annotation, sign, factor and a 40-character formula block, while a text row has 56
 * characters of text.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace Dravitia.REB.Formulas.Serialization
{
    public static class RowSerializer
    {
        public static string SerializeRow(QuantityTakeoffRowBase row)
        {
            return GetRowSegments(row).Aggregate((c, n) => c + n);
        }

        public static IEnumerable<string> GetRowSegments(QuantityTakeoffRowBase row)
        {
            switch (row)
            {
                case QuantityTakeoffRow calculationRow:
                    return GetQuantityTakeOffRowSegments(calculationRow);
                case TextRow textRow:
                    return GetTextRowSegments(textRow);
                default:
                    throw new NotImplementedException("Encountered unsupported row type: " + row);
            }
        }

        private static IEnumerable<string> GetQuantityTakeOffRowSegments(QuantityTakeoffRow row)
        {
            // The widths 2+9+1+1+9+1+6+40+4+1+1+5 add up to 80; changing one segment must keep
            // that total.
            yield return "11";
            yield return GetWithAbsoluteLength(row.ItemNumber, 9, true);
            yield return GetWithAbsoluteLength(row.SubtotalIndex, 1);
            yield return GetRowMark(row);
            yield return GetWithAbsoluteLength(row.Annotation, 9);
            yield return row.IsNegative ? "-" : " ";
            yield return GetWithAbsoluteLength(row.Factor, 6);
            // The formula block covers columns 29-68, formula number included; a missing formula
            // is written as blanks.
            yield return row.Formula?.To40CharString() ?? new string(' ', 40);
            yield return GetWithAbsoluteLength(row.Address?.PageNumber, 4);
            yield return GetWithAbsoluteLength(row.Address?.RowNumber, 1);
            yield return GetWithAbsoluteLength(row.Address?.Index, 1);
            yield return new string(' ', 5);
        }

        private static IEnumerable<string> GetTextRowSegments(TextRow row)
        {
            yield return "11";
            yield return GetWithAbsoluteLength(row.ItemNumber, 9, true);
            yield return GetWithAbsoluteLength(row.SubtotalIndex, 1);
            yield return GetRowMark(row);
            yield return (row.Text ?? String.Empty).PadRight(56, ' ').WithMaxLength(56);
            yield return GetWithAbsoluteLength(row.Address?.PageNumber, 4);
            yield return GetWithAbsoluteLength(row.Address?.RowNumber, 1);
            yield return GetWithAbsoluteLength(row.Address?.Index, 1);
            yield return new string(' ', 5);
        }

        /// <summary>
        /// Pads but never shortens, so the line keeps its fixed width only when values already fit.
        /// Values are right-aligned unless padRight is set.
        /// </summary>
        private static string GetWithAbsoluteLength(string value, int absoluteLength, bool padRight = false)
        {
            return padRight
                ? (value ?? String.Empty).PadRight(absoluteLength, ' ')
                : (value ?? String.Empty).PadLeft(absoluteLength, ' ');
        }

        /// <summary>
        /// Writes a factor as digits without a separator, the last three being decimals, which is
        /// the reverse of the deserializer's reading. For example, 12.5 formats as "12.500", loses
        /// the separator to become "12500" and is padded to " 12500". 0.005 formats as ".005"
        /// because "#" drops the leading zero, giving "     5". Zero is special-cased because
        /// ".000" would otherwise trim to nothing.
        /// </summary>
        private static string GetWithAbsoluteLength(decimal? value, int absoluteLength)
        {
            if (!value.HasValue)
            {
                return new string(' ', absoluteLength);
            }

            if (value == 0)
            {
                return new string(' ', absoluteLength - 1) + "0";
            }
            var fullLength = String.Format("{0:#.000}", value.Value).Replace(",", String.Empty).Replace(".", String.Empty).TrimStart(new[] { '0' }).PadLeft(absoluteLength, ' ').WithMaxLength(absoluteLength);
            return GetWithAbsoluteLength(fullLength, absoluteLength);
        }

        private static string GetRowMark(QuantityTakeoffRowBase row)
        {
            // Inverse of RowMarkDeserializer.ReadMark; an enum value outside the six known ones
            // throws.
            switch (row.Mark)
            {
                case QuantityTakeoffRowMark.TextRow:
                    return "*";
                case QuantityTakeoffRowMark.TemporaryValue:
                    return "H";
                case QuantityTakeoffRowMark.Subtotal:
                    return "Z";
                case QuantityTakeoffRowMark.PositionTotal:
                    return "P";
                case QuantityTakeoffRowMark.Estimate:
                    return "S";
                case QuantityTakeoffRowMark.None:
                    return " ";
                default:
                    throw new NotImplementedException("This mark is not implemented:" + row.Mark);
            }
        }
    }
}
