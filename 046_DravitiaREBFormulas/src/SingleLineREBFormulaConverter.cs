/*
 * Turns a numbered REB formula whose values all sit on one row into a calculation expression
 * string, for the formula numbers listed in SingleLineFormulaNumbers.
 * ToSingleLineCalculationFormula checks the number against that list and dispatches to one
 * converter per number. Each converter renders the five values as invariant-culture strings, with
 * null where a value is absent, and concatenates them into an infix expression using sqrt, sin,
 * tan, ^ and PI(). A converter returns null when a required value is missing; where an optional
 * trailing value is allowed, it is added as a further factor.
 */
namespace Dravitia.REB.Formulas
{
    using System;
    using System.Collections.Generic;
    using System.Linq;

    public static class SingleLineREBFormulaConverter
    {
        /// <summary>
        /// True only for numbers in SingleLineFormulaNumbers; throws for a null formula.
        /// </summary>
        public static bool IsSingleLineFormula(REBFormula formula)
        {
            if (formula == null)
            {
                throw new ArgumentNullException(nameof(formula));
            }

            return SingleLineFormulaNumbers.Contains(formula.FormulaNumber);
        }

        public static string ToSingleLineCalculationFormula(REBFormula singleLineFormula)
        {
            if (singleLineFormula == null)
            {
                throw new ArgumentNullException(nameof(singleLineFormula));
            }

            // The list check runs first, so any number outside the list gets an ArgumentException;
            // the NotImplementedException default is reached only if the list and the switch
            // disagree.
            if (!IsSingleLineFormula(singleLineFormula))
            {
                throw new ArgumentException("The formula type " + singleLineFormula.FormulaNumber + " is not a single line formula", nameof(singleLineFormula));
            }

            switch (singleLineFormula.FormulaNumber)
            {
                case 1:
                    return ConvertFormulaType01(singleLineFormula);
                case 2:
                    return ConvertFormulaType02(singleLineFormula);
                case 3:
                    return ConvertFormulaType03(singleLineFormula);
                case 4:
                    return ConvertFormulaType04(singleLineFormula);
                case 5:
                    return ConvertFormulaType05(singleLineFormula);
                case 6:
                    return ConvertFormulaType06(singleLineFormula);
                case 7:
                    return ConvertFormulaType07(singleLineFormula);
                case 8:
                    return ConvertFormulaType08(singleLineFormula);
                case 9:
                    return ConvertFormulaType09(singleLineFormula);
                case 10:
                    return ConvertFormulaType10(singleLineFormula);
                case 11:
                    return ConvertFormulaType11(singleLineFormula);
                case 12:
                    return ConvertFormulaType12(singleLineFormula);
                case 13:
                    return ConvertFormulaType13(singleLineFormula);
                case 14:
                    return ConvertFormulaType14(singleLineFormula);
                case 15:
                    return ConvertFormulaType15(singleLineFormula);
                case 20:
                    return ConvertFormulaType20(singleLineFormula);
                case 24:
                    return ConvertFormulaType24(singleLineFormula);
                default:
                    throw new NotImplementedException();
            }
        }

        /// <summary>
        /// Must list exactly the numbers the switch handles, since both IsSingleLineFormula and the
        /// dispatch depend on it.
        /// </summary>
        public static IReadOnlyList<int> SingleLineFormulaNumbers { get; } = new[] { 01, 02, 03, 04, 05, 06, 07, 08, 09, 10, 11, 12, 13, 14, 15, 20, 24 }.ToList().AsReadOnly();

        /// <summary>
        /// Indexes 0-4 hold Value1-Value5. A value without HasValue becomes null, which the
        /// converters test to decide whether a formula is complete.
        /// </summary>
        private static string[] ToCultureInvariantStrings(this REBFormula formula)
        {
            return new string[]
            {
                !formula.Value1.HasValue ? null : formula.Value1.ToCultureInvariantString(),
                !formula.Value2.HasValue ? null : formula.Value2.ToCultureInvariantString(),
                !formula.Value3.HasValue ? null : formula.Value3.ToCultureInvariantString(),
                !formula.Value4.HasValue ? null : formula.Value4.ToCultureInvariantString(),
                !formula.Value5.HasValue ? null : formula.Value5.ToCultureInvariantString(),
            };
        }

        /// <summary>
        /// Needs values 1 and 2 and yields a*b/2, or a*b*c/2 with a third value. For example, 4 and
        /// 3 yield "4*3/2", which evaluates to 6.
        /// </summary>
        private static string ConvertFormulaType01(REBFormula formula)
        {
            var segments = formula.ToCultureInvariantStrings();
            if (segments[0] != null
                && segments[1] != null)
            {
                if (segments[2] != null)
                {
                    return segments[0] + "*" + segments[1] + "*" + segments[2] + "/2";
                }
                return segments[0] + "*" + segments[1] + "/2";
            }
            return null;
        }

        /// <summary>
        /// Needs three values and yields a*b*sin(c)/2, times d when a fourth exists. The angle is
        /// passed to sin as written, without unit conversion.
        /// </summary>
        private static string ConvertFormulaType02(REBFormula formula)
        {
            var segments = formula.ToCultureInvariantStrings();
            if (segments[0] != null
                && segments[1] != null
                && segments[2] != null)
            {
                if (segments[3] != null)
                {
                    return segments[0] + "*" + segments[1] + "*sin(" + segments[2] + ")*" + segments[3] + "/2";
                }
                return segments[0] + "*" + segments[1] + "*sin(" + segments[2] + ")/2";
            }
            return null;
        }

        /// <summary>
        /// Needs three side values and builds Heron's formula, repeating the semi-perimeter as text
        /// rather than computing it. For example, 3, 4 and 5 give s = (3+4+5)/2 = 6 and
        /// sqrt(6*3*2*1) = 6, optionally times a fourth value.
        /// </summary>
        private static string ConvertFormulaType03(REBFormula formula)
        {
            var segments = formula.ToCultureInvariantStrings();
            if (segments[0] != null
                && segments[1] != null
                && segments[2] != null)
            {
                var perimeterToBeSqrtd = "(" + segments[0] + "+" + segments[1] + "+" + segments[2] + ")/2";
                if (segments[3] != null)
                {
                    return "sqrt(" + perimeterToBeSqrtd + "*(" + perimeterToBeSqrtd + "-" + segments[0] + ")*(" + perimeterToBeSqrtd + "-" + segments[1] + ")*(" + perimeterToBeSqrtd + "-" + segments[2] + "))*" + segments[3];
                }
                return "sqrt(" + perimeterToBeSqrtd + "*(" + perimeterToBeSqrtd + "-" + segments[0] + ")*(" + perimeterToBeSqrtd + "-" + segments[1] + ")*(" + perimeterToBeSqrtd + "-" + segments[2] + "))";
            }
            return null;
        }

        /// <summary>
        /// A plain product of two or three values; for example, 2.5 and 4 give "2.5*4".
        /// </summary>
        private static string ConvertFormulaType04(REBFormula formula)
        {
            var segments = formula.ToCultureInvariantStrings();
            if (segments[0] != null
                && segments[1] != null)
            {
                if (segments[2] != null)
                {
                    return segments[0] + "*" + segments[1] + "*" + segments[2];
                }
                return segments[0] + "*" + segments[1];
            }
            return null;
        }

        /// <summary>
        /// The mean of the first two values times the third, and times the fourth if present. For
        /// example, 2, 4 and 3 give "(2+4)/2*3" = 9.
        /// </summary>
        private static string ConvertFormulaType05(REBFormula formula)
        {
            var segments = formula.ToCultureInvariantStrings();
            if (segments[0] != null
                && segments[1] != null
                && segments[2] != null)
            {
                if (segments[3] != null)
                {
                    return "(" + segments[0] + "+" + segments[1] + ")/2*" + segments[2] + "*" + segments[3];
                }
                return "(" + segments[0] + "+" + segments[1] + ")/2*" + segments[2];
            }
            return null;
        }

        /// <summary>
        /// Needs two values and yields a*b*PI()/200, with a third value inserted as an extra
        /// factor.
        /// </summary>
        private static string ConvertFormulaType06(REBFormula formula)
        {
            var segments = formula.ToCultureInvariantStrings();
            if (segments[0] != null
                && segments[1] != null)
            {
                if (segments[2] != null)
                {
                    return segments[0] + "*" + segments[1] + "*" + segments[2] + "*PI()/200";
                }
                return segments[0] + "*" + segments[1] + "*PI()/200";
            }
            return null;
        }

        /// <summary>
        /// Needs two values and yields a^2*b*PI()/400, with an optional third factor placed before
        /// the division.
        /// </summary>
        private static string ConvertFormulaType07(REBFormula formula)
        {
            var segments = formula.ToCultureInvariantStrings();
            if (segments[0] != null
                && segments[1] != null)
            {
                if (segments[2] != null)
                {
                    return segments[0] + "^2*" + segments[1] + "*PI()*" + segments[2] + "/400";
                }
                return segments[0] + "^2*" + segments[1] + "*PI()/400";
            }
            return null;
        }

        /// <summary>
        /// Needs the first three values: the difference of the squares of values 1 and 2, times
        /// value 3 and an optional fourth, times PI()/400.
        /// </summary>
        private static string ConvertFormulaType08(REBFormula formula)
        {
            var segments = formula.ToCultureInvariantStrings();
            if (segments[0] != null
                && segments[1] != null
                && segments[2] != null)
            {
                if (segments[3] != null)
                {
                    return "(" + segments[0] + "^2-" + segments[1] + "^2)*" + segments[2] + "*" + segments[3] + "*PI()/400";
                }
                return "(" + segments[0] + "^2-" + segments[1] + "^2)*" + segments[2] + "*PI()/400";
            }
            return null;
        }

        /// <summary>
        /// Two-thirds of the product of two or three values; for example, 3 and 6 give "3*6*2/3" =
        /// 12.
        /// </summary>
        private static string ConvertFormulaType09(REBFormula formula)
        {
            var segments = formula.ToCultureInvariantStrings();
            if (segments[0] != null
                && segments[1] != null)
            {
                if (segments[2] != null)
                {
                    return segments[0] + "*" + segments[1] + "*" + segments[2] + "*2/3";
                }
                return segments[0] + "*" + segments[1] + "*2/3";
            }
            return null;
        }

        /// <summary>
        /// The second value appears twice, halved inside tan and as a factor of PI()/400; a third
        /// value multiplies the whole expression.
        /// </summary>
        private static string ConvertFormulaType10(REBFormula formula)
        {
            var segments = formula.ToCultureInvariantStrings();
            if (segments[0] != null
                && segments[1] != null)
            {
                if (segments[2] != null)
                {
                    return segments[0] + "^2*(tan(" + segments[1] + "/2)-" + segments[1] + "*PI()/400)*" + segments[2];
                }
                return segments[0] + "^2*(tan(" + segments[1] + "/2)-" + segments[1] + "*PI()/400)";
            }
            return null;
        }

        /// <summary>
        /// All four values are required, and they are not used in order. Value 4 enters the square
        /// root together with the difference of values 1 and 2, while value 3 is the factor before
        /// PI()/400.
        /// </summary>
        private static string ConvertFormulaType11(REBFormula formula)
        {
            var segments = formula.ToCultureInvariantStrings();
            if (segments[0] != null
                && segments[1] != null
                && segments[2] != null
                && segments[3] != null)
            {
                return "(" + segments[0] + "+" + segments[1] + ")*sqrt((" + segments[0] + "-" + segments[1] + ")^2+" + segments[3] + "^2)*" + segments[2] + "*PI()/400";
            }
            return null;
        }

        /// <summary>
        /// Needs four values and yields (a^2+ab+b^2)*c*d*PI()/(3*400); the denominator stays as
        /// 3*400 in the text.
        /// </summary>
        private static string ConvertFormulaType12(REBFormula formula)
        {
            var segments = formula.ToCultureInvariantStrings();
            if (segments[0] != null
                && segments[1] != null
                && segments[2] != null
                && segments[3] != null)
            {
                return "(" + segments[0] + "^2+" + segments[0] + "*" + segments[1] + "+" + segments[1] + "^2)*" + segments[2] + "*" + segments[3] + "*PI()/(3*400)";
            }
            return null;
        }

        /// <summary>
        /// Needs all five values: the product of the first two times the sum of the last three,
        /// over 6. For example, 2, 3, 1, 1 and 1 give 2*3*3/6 = 3.
        /// </summary>
        private static string ConvertFormulaType13(REBFormula formula)
        {
            var segments = formula.ToCultureInvariantStrings();
            if (segments[0] != null
                && segments[1] != null
                && segments[2] != null
                && segments[3] != null
                && segments[4] != null)
            {
                return segments[0] + "*" + segments[1] + "*(" + segments[2] + "+" + segments[3] + "+" + segments[4] + ")/6";
            }
            return null;
        }

        /// <summary>
        /// Needs all five values. Values 1/2 and 4/5 form the paired products and value 3 is the
        /// outer factor; this differs from type 15 only by dividing by 12 instead of 6.
        /// </summary>
        private static string ConvertFormulaType14(REBFormula formula)
        {
            var segments = formula.ToCultureInvariantStrings();
            if (segments[0] != null
                && segments[1] != null
                && segments[2] != null
                && segments[3] != null
                && segments[4] != null)
            {
                return "(2*" + segments[0] + "*" + segments[1] + "+2*" + segments[3] + "*" + segments[4] + "+" + segments[0] + "*" + segments[4] + "+" + segments[3] + "*" + segments[1] + ")*" + segments[2] + "/12";
            }
            return null;
        }

        /// <summary>
        /// Same expression as type 14 but divided by 6, so for equal inputs the result is twice as
        /// large.
        /// </summary>
        private static string ConvertFormulaType15(REBFormula formula)
        {
            var segments = formula.ToCultureInvariantStrings();
            if (segments[0] != null
                && segments[1] != null
                && segments[2] != null
                && segments[3] != null
                && segments[4] != null)
            {
                return "(2*" + segments[0] + "*" + segments[1] + "+2*" + segments[3] + "*" + segments[4] + "+" + segments[0] + "*" + segments[4] + "+" + segments[3] + "*" + segments[1] + ")*" + segments[2] + "/6";
            }
            return null;
        }

        /// <summary>
        /// Uses Sign1 as the operator between the two squared values; any other sign, blank
        /// included, returns null. For example, 3, 4 and '+' give "sqrt(3^2+4^2)" = 5.
        /// </summary>
        private static string ConvertFormulaType20(REBFormula formula)
        {
            var segments = formula.ToCultureInvariantStrings();
            if (segments[0] != null && segments[1] != null)
            {
                if (formula.Sign1 != "+" && formula.Sign1 != "-")
                {
                    return null;
                }

                return "sqrt(" + segments[0] + "^2" + formula.Sign1 + segments[1] + "^2)";
            }
            return null;
        }

        /// <summary>
        /// Needs four values and yields a*b/2 times (a/d*sqrt(c^2-d^2) + b/c*(c^2-d^2)). Values 3
        /// and 4 appear only in their difference of squares and as divisors.
        /// </summary>
        private static string ConvertFormulaType24(REBFormula formula)
        {
            var segments = formula.ToCultureInvariantStrings();
            if (segments[0] != null && segments[1] != null && segments[2] != null && segments[3] != null)
            {
                return segments[0] + "*" + segments[1] + "/2*(" +
                    segments[0] + "/" + segments[3] + "*sqrt(" + segments[2] + "^2-" + segments[3] + "^2)+" +
                    segments[1] + "/" + segments[2] + "*(" + segments[2] + "^2-" + segments[3] + "^2))";
            }
            return null;
        }
    }
}
