/*
 * Parses the calculation part of an 80-character type-11 REB line into a QuantityTakeoffRow: the
 * row sign, the annotation, the factor, and either a free-text formula or a numbered formula with
 * five values and signs. The mark comes from RowMarkDeserializer. REBRowDeserializer fills in the
 * item number, subtotal index and address afterwards, so rows built here lack those fields until
 * then. Column offsets below are zero-based.
 */
using System;
using System.Globalization;

namespace Dravitia.REB.Formulas.Serialization
{
    /// <summary>
    /// Line format is specified in
    /// Richtlinie -REB: REB 23.003 LV-Datenaustauschformat
    /// Section 7.6.2 Format der Datensätze 11
    /// </summary>
    public static class FormulaRowDeserializer
    {
        public static QuantityTakeoffRow ReadNonTextRow(string rebLine)
        {
            if (rebLine == null)
            {
                throw new ArgumentNullException(nameof(rebLine));
            }

            if (rebLine.Length != 80)
            {
                throw new ArgumentException("The line must be exactly 80 characters long", nameof(rebLine));
            }

            var mark = RowMarkDeserializer.ReadMark(rebLine);

            var newNonTextRow = new QuantityTakeoffRow();

            // Column 22 holds the row sign; only a literal '-' makes the row negative, and
            // anything else, blank included, is positive.
            var negativeSign = rebLine.Substring(22, 1);
            newNonTextRow.IsNegative = negativeSign == "-";

            // Columns 13-21; a blank annotation is stored as null rather than as spaces.
            var annotation = rebLine.Substring(13, 9);
            newNonTextRow.Annotation = String.IsNullOrWhiteSpace(annotation) ? null : annotation.Trim();

            // Columns 23-28. A comma is accepted as the decimal separator. Without any separator
            // the last three digits are decimals, so "12500" becomes "12.500" and "5" becomes
            // "0.005".
            var factorString = rebLine.Substring(23, 6).Replace(',', '.').Trim();

            if (!factorString.Contains(".") && factorString.Length >= 4)
            {
                factorString = factorString.Substring(0, factorString.Length - 3) + "." + factorString.Substring(factorString.Length - 3);
            }
            else if (!factorString.Contains(".") && factorString.Length < 4 && factorString.Length > 0)
            {
                factorString = "0." + factorString.PadLeft(3, '0');
            }

            // An empty or unparsable factor leaves Factor unassigned instead of throwing.
            if (!String.IsNullOrWhiteSpace(factorString)
                && decimal.TryParse(factorString, NumberStyles.Number, CultureInfo.InvariantCulture, out var factor))
            {
                newNonTextRow.Factor = factor;
            }

            var formulaNumberStr = rebLine.Substring(29, 2);
            // Formula number 91 marks a free formula whose text fills columns 31-68 in place of
            // the five value/sign pairs.
            if (formulaNumberStr == "91")
            {
                var freeContent = rebLine.Substring(31, 38);
                newNonTextRow.Formula = new FreeFormula
                {
                    Content = freeContent.Trim()
                };
            }
            else
            {
                newNonTextRow.Formula = ReadFormula(rebLine);
            }

            newNonTextRow.Mark = mark;
            return newNonTextRow;
        }

        private static REBFormula ReadFormula(string rebLine)
        {
            // A blank or non-numeric formula number yields 0.
            var formulaNumber = 0;
            var formulaNumberStr = rebLine.Substring(29, 2);
            if (!String.IsNullOrWhiteSpace(formulaNumberStr)
                && int.TryParse(formulaNumberStr, out int parsedFormulaNumber))
            {
                formulaNumber = parsedFormulaNumber;
            }

            // Value fields alternate with one-character sign fields: value1 is 9 wide (31-39) and
            // the others are 6 wide, each followed by its sign at 40, 47, 54, 61 and 68. Signs are
            // kept raw, blanks included.
            var value1 = rebLine.Substring(31, 9);
            var value2 = rebLine.Substring(41, 6);
            var value3 = rebLine.Substring(48, 6);
            var value4 = rebLine.Substring(55, 6);
            var value5 = rebLine.Substring(62, 6);
            var sign1 = rebLine.Substring(40, 1);
            var sign2 = rebLine.Substring(47, 1);
            var sign3 = rebLine.Substring(54, 1);
            var sign4 = rebLine.Substring(61, 1);
            var sign5 = rebLine.Substring(68, 1);

            return new REBFormula
            {
                FormulaNumber = formulaNumber,
                Sign1 = sign1,
                Sign2 = sign2,
                Sign3 = sign3,
                Sign4 = sign4,
                Sign5 = sign5,
                Value1 = new REBNumericalOrAddress(value1),
                Value2 = new REBNumericalOrAddress(value2),
                Value3 = new REBNumericalOrAddress(value3),
                Value4 = new REBNumericalOrAddress(value4),
                Value5 = new REBNumericalOrAddress(value5),
            };
        }
    }
}
