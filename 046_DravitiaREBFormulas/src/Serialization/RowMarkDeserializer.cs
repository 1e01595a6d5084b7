/*
 * Maps the single mark character in column 12 of an 80-character REB line to a
 * QuantityTakeoffRowMark; RowSerializer.GetRowMark writes the same mapping back.
 */
using System;

namespace Dravitia.REB.Formulas.Serialization
{
    public static class RowMarkDeserializer
    {
        public static QuantityTakeoffRowMark ReadMark(string rebLine)
        {
            if (rebLine == null)
            {
                throw new ArgumentNullException(nameof(rebLine));
            }

            if (rebLine.Length != 80)
            {
                throw new ArgumentException("The line must be exactly 80 characters long", nameof(rebLine));
            }

            // The comparison is case-insensitive, so "z" reads as Subtotal. A blank or any
            // unlisted character falls back to None instead of failing.
            switch (rebLine.Substring(12, 1).ToUpperInvariant())
            {
                case "*":
                    return QuantityTakeoffRowMark.TextRow;
                case "H":
                    return QuantityTakeoffRowMark.TemporaryValue;
                case "Z":
                    return QuantityTakeoffRowMark.Subtotal;
                case "P":
                    return QuantityTakeoffRowMark.PositionTotal;
                case "S":
                    return QuantityTakeoffRowMark.Estimate;
                default:
                    return QuantityTakeoffRowMark.None;
            }
        }
    }
}
