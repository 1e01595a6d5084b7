/*
 * A formula line with a number from 0 to 99 and five value slots, each followed by a sign. Signs
 * are normalized on every set, and To40CharString lays the line out in fixed-width fields.
 */
using System;
using System.Text.RegularExpressions;

namespace Dravitia.REB.Formulas
{
    public class REBFormula : FormulaBase
    {
        private int _formulaNumber;

        public int FormulaNumber
        {
            get { return _formulaNumber; }
            // Values outside 0–99 fall back to 0, so 120 or -1 become 0; this keeps the "00"
            // format in To40CharString at two digits.
            set { _formulaNumber = value < 100 && value >= 0 ? value : 0; }
        }

        public REBNumericalOrAddress Value1 { get; set; } = new REBNumericalOrAddress();

        private string _sign1;

        public string Sign1
        {
            get { return _sign1; }
            set { _sign1 = NormalizeSign(value); }
        }

        public REBNumericalOrAddress Value2 { get; set; } = new REBNumericalOrAddress();

        private string _sign2;

        public string Sign2
        {
            get { return _sign2; }
            set { _sign2 = NormalizeSign(value); }
        }

        public REBNumericalOrAddress Value3 { get; set; } = new REBNumericalOrAddress();

        private string _sign3;

        public string Sign3
        {
            get { return _sign3; }
            set { _sign3 = NormalizeSign(value); }
        }

        public REBNumericalOrAddress Value4 { get; set; } = new REBNumericalOrAddress();

        private string _sign4;

        public string Sign4
        {
            get { return _sign4; }
            set { _sign4 = NormalizeSign(value); }
        }

        public REBNumericalOrAddress Value5 { get; set; } = new REBNumericalOrAddress();

        private string _sign5;

        public string Sign5
        {
            get { return _sign5; }
            set { _sign5 = NormalizeSign(value); }
        }

        /// <summary>
        /// Anything starting with "-" becomes "-"; otherwise every character except "+", "*", "/"
        /// and "=" is removed and the rest goes through WithMaxLength(1). Examples: " *+" gives
        /// "*", " -" gives null because the minus is not first, and "x" gives null.
        /// </summary>
        private static string NormalizeSign(string givenSign)
        {
            if (givenSign == null)
            {
                return null;
            }
            if (givenSign.StartsWith("-", StringComparison.OrdinalIgnoreCase))
            {
                return "-";
            }
            var leadingSigns = Regex.Replace(givenSign, $"[^\\+\\*/=]", string.Empty);
            var safeSign = leadingSigns.WithMaxLength(1);
            if (!string.IsNullOrWhiteSpace(safeSign))
            {
                return safeSign;
            }
            return null;
        }

        /// <summary>
        /// Field widths: two digits for the number, 9 for Value1, 6 for each of Value2 to Value5,
        /// and one character per sign, a space when the sign is null. That makes 2+9+4*6+5 = 40
        /// when ToREBDA11String returns the requested width. Absent values are padded with the same
        /// number of spaces.
        /// </summary>
        public override string To40CharString()
        {
            return $"{FormulaNumber:00}" +
                   (Value1.HasValue ? Value1.ToREBDA11String(9) : $"{new string(' ', 9)}") +
                   (Sign1 ?? " ") +
                   (Value2.HasValue ? Value2.ToREBDA11String(6) : $"{new string(' ', 6)}") +
                   (Sign2 ?? " ") +
                   (Value3.HasValue ? Value3.ToREBDA11String(6) : $"{new string(' ', 6)}") +
                   (Sign3 ?? " ") +
                   (Value4.HasValue ? Value4.ToREBDA11String(6) : $"{new string(' ', 6)}") +
                   (Sign4 ?? " ") +
                   (Value5.HasValue ? Value5.ToREBDA11String(6) : $"{new string(' ', 6)}") +
                   (Sign5 ?? " ");
        }
    }
}
