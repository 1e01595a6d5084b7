/*
 * Builds a position long text from REB rows in list order. A text row contributes its text as a
 * line. A takeoff row contributes a line with its explanation followed by ":", then "FN: ", the
 * first two characters of its formula string, ", " and the rest of that string with trailing
 * whitespace trimmed. The method returns null when nothing but whitespace was produced, and
 * otherwise returns the text with trailing whitespace removed.
 */
using Dravitia.REB.Formulas;
using System;
using System.Collections.Generic;
using System.Text;

namespace Dravitia.REB.ToAVA
{
    public static class PositionLongTextReader
    {
        /// <summary>
        /// Creates the resulting position long text from the given rows. Requires formulas in DO4,
        /// WS10 or CP437 encoding to properly convert the formula items into human-readable information.
        /// </summary>
        public static string GetPositionLongTextFromREBRows(List<QuantityTakeoffRowBase> rows)
        {
            if (rows == null) throw new ArgumentNullException(nameof(rows));
            var stringBuilder = new StringBuilder();
            foreach (var row in rows)
            {
                QuantityTakeoffRow mainRow;
                switch (row)
                {
                    case TextRow _:
                        var textRow = row as TextRow;
                        stringBuilder.AppendLine(textRow.Text);
                        continue;
                    case QuantityTakeoffRow _:
                        mainRow = row as QuantityTakeoffRow;
                        break;
                    default:
                        // Row types other than the two handled here stop the conversion with an
                        // exception.
                        throw new NotImplementedException();
                }

                var isExplanationNoteNeeded = !string.IsNullOrWhiteSpace(mainRow.BvbsExplanation);
                if (isExplanationNoteNeeded)
                {
                    stringBuilder.Append(mainRow.BvbsExplanation + ":");
                }

                var formulaItem = mainRow.Formula?.To40CharString();
                if (!string.IsNullOrWhiteSpace(formulaItem))
                {
                    if (isExplanationNoteNeeded)
                    {
                        // A space separates "Note:" from "FN:" only when both are present.
                        stringBuilder.Append(" ");
                    }
                    stringBuilder.Append("FN: " + formulaItem.Substring(0, 2) + ", ");
                    stringBuilder.AppendLine(formulaItem.Substring(2).TrimEnd());
                }
                else if (isExplanationNoteNeeded)
                {
                    // An explanation without a formula still ends its own line, so the next row
                    // starts on a new line.
                    stringBuilder.AppendLine();
                }
            }
            if (!string.IsNullOrWhiteSpace(stringBuilder.ToString()))
            {
                return stringBuilder.ToString().TrimEnd();
            }
            return null;
        }
    }
}
