/*
 * Builds one infix calculation string from a group of REBFormula lines that share a formula
 * number. The public method validates the group and dispatches on that number to a private
 * converter. Each converter reads the Value1–Value5 and Sign1–Sign5 slots of every line in order,
 * renders values with ToCultureInvariantString and joins them with operators, "^" and sqrt(...).
 * Empty input, numbers without a converter and some incomplete groups yield null; only a null list
 * or mixed formula numbers throw.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace Dravitia.REB.Formulas
{
    public static class MultiLineREBFormulaConverter
    {
        /// <summary>
        /// Every line must carry the same FormulaNumber, because only the first line's number
        /// selects the converter; an empty list returns null before that check runs.
        /// </summary>
        public static string ToSingleLineCalculationFormula(List<REBFormula> multiLineFormulas)
        {
            if (multiLineFormulas == null)
            {
                throw new ArgumentNullException(nameof(multiLineFormulas));
            }

            if (multiLineFormulas.Count == 0)
            {
                return null;
            }
            if (multiLineFormulas.Select(f => f.FormulaNumber).Distinct().Count() != 1)
            {
                throw new ArgumentException("All formulas must have the same formula number", nameof(multiLineFormulas));
            }
            switch (multiLineFormulas[0].FormulaNumber)
            {
                case 00:
                    return ConvertFormulaNumber00(multiLineFormulas);
                case 21:
                    return ConvertFormulaNumber21(multiLineFormulas);
                case 22:
                    return ConvertFormulaNumber22(multiLineFormulas);
                case 23:
                    return ConvertFormulaNumber23(multiLineFormulas);
                case 25:
                    return ConvertFormulaNumber25(multiLineFormulas);
                // Example: one line with Value1 9, Sign1 "+" and Value2 16 gives "sqrt(9+16)" if
                // the values render as 9 and 16.
                case 30:
                    // sqrt of formulas 00
                    var totalCalculation00 = ConvertFormulaNumber00(multiLineFormulas);
                    return $"sqrt({totalCalculation00})";
                case 31:
                    return ConvertFormulaNumber31(multiLineFormulas);
                case 32:
                    return ConvertFormulaNumber32(multiLineFormulas);
            }
            // Numbers without a converter fall through to null, the same result some converters
            // return for incomplete groups.
            return null;
        }

        /// <summary>
        /// Concatenates, line by line and in slot order, every present value and every non-blank
        /// sign with no separators, so a "=" sign stays in the result. Example: lines (2, "*", 3,
        /// "+") and (4, "=") give "2*3+4=" if the values render as 2, 3 and 4.
        /// </summary>
        private static string ConvertFormulaNumber00(List<REBFormula> formulas)
        {
            var result = string.Empty;

            foreach (var formula in formulas)
            {
                if (formula.Value1.HasValue)
                {
                    result += formula.Value1.ToCultureInvariantString();
                }
                if (!string.IsNullOrWhiteSpace(formula.Sign1))
                {
                    result += formula.Sign1;
                }

                if (formula.Value2.HasValue)
                {
                    result += formula.Value2.ToCultureInvariantString();
                }
                if (!string.IsNullOrWhiteSpace(formula.Sign2))
                {
                    result += formula.Sign2;
                }

                if (formula.Value3.HasValue)
                {
                    result += formula.Value3.ToCultureInvariantString();
                }
                if (!string.IsNullOrWhiteSpace(formula.Sign3))
                {
                    result += formula.Sign3;
                }

                if (formula.Value4.HasValue)
                {
                    result += formula.Value4.ToCultureInvariantString();
                }
                if (!string.IsNullOrWhiteSpace(formula.Sign4))
                {
                    result += formula.Sign4;
                }

                if (formula.Value5.HasValue)
                {
                    result += formula.Value5.ToCultureInvariantString();
                }
                if (!string.IsNullOrWhiteSpace(formula.Sign5))
                {
                    result += formula.Sign5;
                }

                // Usually, FormulaNumber 00 resets a previous calculation so far and starts a new one
                // But it still can be safely reused to continue the calculation, so we won't cut it off here
            }

            return result;
        }

        /// <summary>
        /// Sums distances between consecutive points. Each line adds the point (Value2, Value3),
        /// and when Value4 is present a second point (Value4, Value5); a Sign5 of "-" marks that
        /// line's points negative. Points i and i+1 give sqrt((x2-x1)^2+(y2-y1)^2), prefixed with
        /// "(-1)*" when point i is negative. Example: points (0,0) and (3,4) yield
        /// "sqrt((3-0)^2+(4-0)^2)", which evaluates to 5.
        /// </summary>
        private static string ConvertFormulaNumber21(List<REBFormula> formulas)
        {
            var values1 = new List<string>();
            var values2 = new List<string>();
            var isNegative = new List<bool>();

            foreach (var formula in formulas)
            {
                var formulaIsNegative = formula.Sign5 == "-";
                if (formula.Value4.HasValue)
                {
                    // In this formula, a circle line is indicated by having the 
                    // first coordinate set for both values
                    values1.Add(formula.Value2.ToCultureInvariantString());
                    values1.Add(formula.Value4.ToCultureInvariantString());

                    values2.Add(formula.Value3.ToCultureInvariantString());
                    values2.Add(formula.Value5.ToCultureInvariantString());

                    isNegative.Add(formulaIsNegative);
                    isNegative.Add(formulaIsNegative);
                }
                else
                {
                    values1.Add(formula.Value2.ToCultureInvariantString());
                    values2.Add(formula.Value3.ToCultureInvariantString());
                    isNegative.Add(formulaIsNegative);
                }
            }

            var calculation = string.Empty;
            // The three lists always grow in step, so both bounds agree; fewer than two points
            // leave the loop unrun and the calculation empty.
            for (int i = 0; i < values1.Count - 1 && i < values2.Count - 1; i++)
            {
                if (isNegative[i])
                {
                    calculation += "(-1)*";
                }
                calculation += "sqrt(";
                var c1 = values1[i];
                var c2 = values1[i + 1];

                var d1 = values2[i];
                var d2 = values2[i + 1];

                calculation += $"({c2}-{c1})^2+({d2}-{d1})^2";
                calculation += ")+";
            }

            calculation = calculation.TrimEnd('+');

            // Only the last line's Value1, if present, multiplies the whole sum, e.g.
            // "(sqrt(...)+sqrt(...))*2" for a value that renders as 2; Value1 of earlier lines is
            // ignored.
            if (formulas.Last().Value1.HasValue)
            {
                calculation = $"({calculation})*{formulas.Last().Value1.ToCultureInvariantString()}";
            }

            return calculation;
        }

        /// <summary>
        /// Collects points exactly as number 21 does, but turns each consecutive pair into
        /// (x1+x2)*(y1-y2), negated with "(-1)*" when the first point's line has Sign5 "-".
        /// Example: points (1,5) and (3,2) yield "(1+3)*(5-2)".
        /// </summary>
        private static string ConvertFormulaNumber22(List<REBFormula> formulas)
        {
            var values1 = new List<string>();
            var values2 = new List<string>();
            var isNegative = new List<bool>();

            foreach (var formula in formulas)
            {
                var formulaIsNegative = formula.Sign5 == "-";
                if (formula.Value4.HasValue)
                {
                    // In this formula, a circle line is indicated by having the 
                    // first coordinate set for both values
                    values1.Add(formula.Value2.ToCultureInvariantString());
                    values1.Add(formula.Value4.ToCultureInvariantString());

                    values2.Add(formula.Value3.ToCultureInvariantString());
                    values2.Add(formula.Value5.ToCultureInvariantString());

                    isNegative.Add(formulaIsNegative);
                    isNegative.Add(formulaIsNegative);
                }
                else
                {
                    values1.Add(formula.Value2.ToCultureInvariantString());
                    values2.Add(formula.Value3.ToCultureInvariantString());
                    isNegative.Add(formulaIsNegative);
                }
            }

            var calculation = string.Empty;
            for (int i = 0; i < values1.Count - 1 && i < values2.Count - 1; i++)
            {
                if (isNegative[i])
                {
                    calculation += "(-1)*";
                }
                var c1 = values1[i];
                var c2 = values1[i + 1];

                var d1 = values2[i];
                var d2 = values2[i + 1];

                calculation += $"({c1}+{c2})*({d1}-{d2})+";
            }

            calculation = calculation.TrimEnd('+');

            // As with number 21, only the last line's Value1 scales the sum.
            if (formulas.Last().Value1.HasValue)
            {
                calculation = $"({calculation})*{formulas.Last().Value1.ToCultureInvariantString()}";
            }

            return calculation;
        }

        /// <summary>
        /// The last line's Sign3 picks the variant: "=" selects the volume variant, and anything
        /// else, including null, selects the surface variant. Both apply the trapezoidal rule along
        /// the Value1 positions.
        /// </summary>
        private static string ConvertFormulaNumber23(List<REBFormula> formulas)
        {
            if (formulas.Last().Sign3 == "=")
            {
                return ConvertFormulaNumber23_Volume(formulas);
            }
            return ConvertFormulaNumber23_Surface(formulas);
        }

        /// <summary>
        /// Every line needs Value1, Value2 and Value3; Value4 and Value5 are added when present.
        /// Consecutive lines give (p_i-p_{i-1})*((h_i+h_{i-1})/2), with the later line first.
        /// Example: lines (0, 1, 1) and (10, 2, 2) give "(10-0)*(((2+2)+(1+1))/2)".
        /// </summary>
        private static string ConvertFormulaNumber23_Surface(List<REBFormula> formulas)
        {
            var values1 = new List<string>();
            foreach (var formula in formulas)
            {
                if (!formula.Value1.HasValue)
                {
                    return null;
                }
                values1.Add(formula.Value1.ToCultureInvariantString());
            }

            var heights = new List<string>();

            for (int i = 0; i < values1.Count; i++)
            {
                if (formulas[i].Value2.HasValue && formulas[i].Value3.HasValue)
                {
                    var value = formulas[i].Value2.ToCultureInvariantString() + "+" + formulas[i].Value3.ToCultureInvariantString();
                    if (formulas[i].Value4.HasValue)
                    {
                        value += "+" + formulas[i].Value4.ToCultureInvariantString();
                    }
                    if (formulas[i].Value5.HasValue)
                    {
                        value += "+" + formulas[i].Value5.ToCultureInvariantString();
                    }

                    value = $"({value})";

                    heights.Add(value);
                }
            }

            // A line lacking Value2 or Value3 adds no entry, so the counts differ and null is
            // returned instead of pairing misaligned entries.
            if (heights.Count != values1.Count)
            {
                return null;
            }

            var calculation = string.Empty;
            // Starting at 1 pairs each line with its predecessor; a single line leaves the result
            // empty.
            for (int i = 1; i < values1.Count; i++)
            {
                var surfaceValue = "(" + values1[i] + "-" + values1[i - 1] + ")";
                var calcElement = surfaceValue + "*((" + heights[i] + "+" + heights[i - 1] + ")/2)";
                calculation += calcElement + "+";
            }
            return calculation.TrimEnd('+');
        }

        /// <summary>
        /// Same trapezoidal sum as the surface variant, but each line only needs Value1 and Value2;
        /// Value3 to Value5 are added to Value2 when present. Example: lines (0, 4) and (2, 6) give
        /// "(2-0)*(((6)+(4))/2)".
        /// </summary>
        private static string ConvertFormulaNumber23_Volume(List<REBFormula> formulas)
        {
            var values1 = new List<string>();

            foreach (var formula in formulas)
            {
                if (!formula.Value1.HasValue)
                {
                    return null;
                }
                values1.Add(formula.Value1.ToCultureInvariantString());
            }

            var surfaces = new List<string>();

            for (int i = 0; i < values1.Count; i++)
            {
                if (formulas[i].Value2.HasValue)
                {
                    var value = formulas[i].Value2.ToCultureInvariantString() ?? "";
                    if (formulas[i].Value3.HasValue)
                    {
                        value += "+" + formulas[i].Value3.ToCultureInvariantString();
                    }
                    if (formulas[i].Value4.HasValue)
                    {
                        value += "+" + formulas[i].Value4.ToCultureInvariantString();
                    }
                    if (formulas[i].Value5.HasValue)
                    {
                        value += "+" + formulas[i].Value5.ToCultureInvariantString();
                    }

                    value = $"({value})";

                    surfaces.Add(value);
                }
            }

            if (surfaces.Count != values1.Count)
            {
                return null;
            }

            var calculation = string.Empty;
            for (int i = 1; i < values1.Count; i++)
            {
                var distanceValue = "(" + values1[i] + "-" + values1[i - 1] + ")";
                var calcElement = distanceValue + "*((" + surfaces[i] + "+" + surfaces[i - 1] + ")/2)";
                calculation += calcElement + "+";
            }
            return calculation.TrimEnd('+');
        }

        /// <summary>
        /// Only lines holding all of Value1 to Value4 count; other lines are skipped without
        /// notice. Each kept line gives the term (v3+v4)/2*v2, and consecutive kept lines combine
        /// as (v1_i-v1_{i-1})*(A_i+A_{i-1})/2. Example: lines (0, 2, 1, 3) and (5, 2, 3, 5) give
        /// "(5-0)*((3+5)/2*2+(1+3)/2*2)/2".
        /// </summary>
        private static string ConvertFormulaNumber25(List<REBFormula> formulas)
        {
            var values1 = new List<string>();
            var values2 = new List<string>();
            var values3 = new List<string>();
            var values4 = new List<string>();

            foreach (var formula in formulas)
            {
                if (formula.Value1.HasValue && formula.Value2.HasValue && formula.Value3.HasValue && formula.Value4.HasValue)
                {
                    values1.Add(formula.Value1.ToCultureInvariantString());
                    values2.Add(formula.Value2.ToCultureInvariantString());
                    values3.Add(formula.Value3.ToCultureInvariantString());
                    values4.Add(formula.Value4.ToCultureInvariantString());
                }
            }
            // Fewer than two complete lines leave nothing to pair, so null is returned.
            if (values1.Count <= 1)
            {
                return null;
            }

            var surfaces = new List<string>();
            for (int i = 0; i < values1.Count; i++)
            {
                surfaces.Add($"({values3[i]}+{values4[i]})/2*{values2[i]}");
            }

            var calculation = string.Empty;
            for (int i = 1; i < values1.Count; i++)
            {
                var distanceValue = "(" + values1[i] + "-" + values1[i - 1] + ")";
                var calcElement = distanceValue + "*(" + surfaces[i] + "+" + surfaces[i - 1] + ")/2";
                calculation += calcElement + "+";
            }
            return calculation.TrimEnd('+');
        }

        /// <summary>
        /// Arithmetic mean of every present value across all lines, in line and slot order: values
        /// 2, 4 and 6 give "(2+4+6)/3".
        /// </summary>
        private static string ConvertFormulaNumber31(List<REBFormula> formulas)
        {
            var allValues = new List<string>();
            foreach (var formula in formulas)
            {
                if (formula.Value1.HasValue)
                {
                    allValues.Add(formula.Value1.ToCultureInvariantString());
                }
                if (formula.Value2.HasValue)
                {
                    allValues.Add(formula.Value2.ToCultureInvariantString());
                }
                if (formula.Value3.HasValue)
                {
                    allValues.Add(formula.Value3.ToCultureInvariantString());
                }
                if (formula.Value4.HasValue)
                {
                    allValues.Add(formula.Value4.ToCultureInvariantString());
                }
                if (formula.Value5.HasValue)
                {
                    allValues.Add(formula.Value5.ToCultureInvariantString());
                }
            }

            // Aggregate without a seed throws on an empty sequence, so a group with no values
            // returns null first.
            if (!allValues.Any())
            {
                return null;
            }

            var sum = allValues.Select(v => $"{v}")
                .Aggregate((c, n) => $"{c}+{n}");

            return $"({sum})/{allValues.Count}";
        }

        /// <summary>
        /// Root mean square of every present value: 3 and 4 give "sqrt((3^2+4^2)/2)".
        /// </summary>
        private static string ConvertFormulaNumber32(List<REBFormula> formulas)
        {
            var allValues = new List<string>();
            foreach (var formula in formulas)
            {
                if (formula.Value1.HasValue)
                {
                    allValues.Add(formula.Value1.ToCultureInvariantString());
                }
                if (formula.Value2.HasValue)
                {
                    allValues.Add(formula.Value2.ToCultureInvariantString());
                }
                if (formula.Value3.HasValue)
                {
                    allValues.Add(formula.Value3.ToCultureInvariantString());
                }
                if (formula.Value4.HasValue)
                {
                    allValues.Add(formula.Value4.ToCultureInvariantString());
                }
                if (formula.Value5.HasValue)
                {
                    allValues.Add(formula.Value5.ToCultureInvariantString());
                }
            }

            // Same guard as number 31: no values gives null rather than an exception from
            // Aggregate.
            if (!allValues.Any())
            {
                return null;
            }

            var sum = allValues.Select(v => $"{v}")
                .Select(v => $"{v}^2")
                .Aggregate((c, n) => $"{c}+{n}");

            return $"sqrt(({sum})/{allValues.Count})";
        }
    }
}
