/*
 * Takes one of three paths by the kind of rows in the run. All text rows go to
 * TextRowDeserializer. All free formulas go to FreeFormulaReader. Any other run yields at most two
 * calculations: a description from the first row's BvbsExplanation, and one formula calculation
 * built from the run's REB formulas, scaled by the first row's factor and sign. The callback
 * receives each calculation created here together with the row it belongs to.
 */
using Dravitia.AVA.Contents.ServiceSpecificationContents;
using Dravitia.REB.Formulas;
using Dravitia.REB.Formulas.Serialization;
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;

namespace Dravitia.REB.ToAVA
{
    /// <summary>
    /// Turns one run of rows (see <see cref="REBRowGrouper"/>) into calculations: text rows into
    /// descriptions, free formulas through <see cref="FreeFormulaReader"/>, REB formulas through
    /// the single- and multi-line converters. A formula calculation is described by the address
    /// of its last row, so other rows can reference it.
    /// </summary>
    public static class REBRowConverter
    {
        public static List<Calculation> ConvertRowsToCalculations(List<QuantityTakeoffRowBase> rows, HashSet<Calculation> calculationsToExcludeFromTotal,
            Action<QuantityTakeoffRowBase, Calculation> afterCalculationCreationCallback)
        {
            // An empty list satisfies All and takes this path.
            if (rows.All(r => r is TextRow))
            {
                return TextRowDeserializer.ConvertRowsToCalculations(rows.Cast<TextRow>().ToList(), afterCalculationCreationCallback);
            }
            // Every row past this point must be a QuantityTakeoffRow; a text row mixed into the
            // run makes the cast throw InvalidCastException.
            var formulaRows = rows.Cast<QuantityTakeoffRow>().ToList();
            if (formulaRows.All(r => r.Formula is FreeFormula))
            {
                return FreeFormulaReader.ConvertRowsToCalculations(formulaRows, calculationsToExcludeFromTotal, afterCalculationCreationCallback);
            }

            var calculations = new List<Calculation>();
            var firstRow = formulaRows.First();
            var lastRow = formulaRows.Last();
            // This description-only calculation is reported to the callback with the first row.
            if (!string.IsNullOrWhiteSpace(firstRow.BvbsExplanation))
            {
                calculations.Add(new Calculation { Description = firstRow.BvbsExplanation });
                afterCalculationCreationCallback?.Invoke(firstRow, calculations.Last());
            }
            // Rows whose formula is not a REBFormula, null included, are dropped. A run without
            // REB formulas returns only the description, if there is one.
            var rebFormulas = formulaRows.Select(r => r.Formula).OfType<REBFormula>().ToList();
            if (rebFormulas.Count == 0)
            {
                return calculations;
            }
            // The single-line converter is used only for exactly one formula that qualifies as
            // single-line; every other case goes to the multi-line converter.
            var formula = rebFormulas.Count == 1 && SingleLineREBFormulaConverter.IsSingleLineFormula(rebFormulas[0])
                ? SingleLineREBFormulaConverter.ToSingleLineCalculationFormula(rebFormulas[0])
                : MultiLineREBFormulaConverter.ToSingleLineCalculationFormula(rebFormulas);
            // A trailing "=" is cut off; a null result stays null and is caught by the blank check
            // below.
            formula = formula?.TrimEnd('=');
            if (string.IsNullOrWhiteSpace(formula))
            {
                return calculations;
            }
            // The factor is written with the invariant culture, so the decimal separator is always
            // a point: factor 0.5 and formula "2*3" give "0.5*(2*3)".
            if (firstRow.Factor.HasValue)
            {
                formula = firstRow.Factor.Value.ToString(CultureInfo.InvariantCulture) + "*(" + formula + ")";
            }
            // The sign is applied after the factor, so a negative first row turns "0.5*(2*3)" into
            // "-1*(0.5*(2*3))".
            if (firstRow.IsNegative)
            {
                formula = "-1*(" + formula + ")";
            }
            var calculation = new Calculation { Description = lastRow.Address.ToString(), Formula = formula };
            // The set is supplied by the caller and collects calculations that must not count
            // toward the total; it must be non-null whenever a last row's mark excludes it.
            if (!lastRow.Mark.RowShouldFactorIntoTotalQuantity())
            {
                calculationsToExcludeFromTotal.Add(calculation);
            }
            calculations.Add(calculation);
            // The formula calculation is reported with the last row, the row whose address it
            // carries.
            afterCalculationCreationCallback?.Invoke(lastRow, calculation);
            return calculations;
        }
    }
}
