/*
 * Reports whether a REBFormula line ends a multi-line formula: true when Sign5 is "=", or when one
 * of Sign1–Sign4 is "=" and the slot right after it holds no value. Example: Value1 5, Sign1 "="
 * and an empty Value2 give true.
 */
using System;

namespace Dravitia.REB.Formulas
{
    public static class MultiLineREBFormulaEndingReader
    {
        public static bool IsEndOfMultiLineFormula(REBFormula multiLineFormula)
        {
            if (multiLineFormula == null)
            {
                throw new ArgumentNullException(nameof(multiLineFormula));
            }

            return (multiLineFormula.Value2?.HasValue != true && multiLineFormula.Sign1 == "=")
                   || (multiLineFormula?.Value3.HasValue != true && multiLineFormula.Sign2 == "=")
                   || (multiLineFormula?.Value4.HasValue != true && multiLineFormula.Sign3 == "=")
                   || (multiLineFormula?.Value5.HasValue != true && multiLineFormula.Sign4 == "=")
                   || multiLineFormula.Sign5 == "=";
        }
    }
}
