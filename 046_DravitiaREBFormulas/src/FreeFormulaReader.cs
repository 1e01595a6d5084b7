/*
 * Turns quantity takeoff rows that hold free-text formulas into Calculation objects. Row contents,
 * each without trailing whitespace, are joined until the text ends with "=". That closes one
 * calculation: its description is the closing row's address, and its formula is the text wrapped
 * in the factor and sign of the run's first row. Rows with an explanation are queued and emitted
 * as description-only calculations just before the next formula calculation. Closing rows whose
 * mark does not count toward the total have their calculation added to the caller's exclusion set.
 */
using Dravitia.AVA.Contents.ServiceSpecificationContents;
using System;
using System.Collections.Generic;
using System.Linq;

namespace Dravitia.REB.Formulas
{
    public static class FreeFormulaReader
    {
        public static List<Calculation> ConvertRowsToCalculations(List<QuantityTakeoffRow> rows,
            HashSet<Calculation> calculationsToExcludeFromTotal, Action<QuantityTakeoffRowBase, Calculation> afterCalculationCreationCallback = null)
        {
            if (rows == null)
            {
                throw new ArgumentNullException(nameof(rows));
            }
            if (calculationsToExcludeFromTotal == null)
            {
                throw new ArgumentNullException(nameof(calculationsToExcludeFromTotal));
            }

            // A null Formula also fails this check, because the is-test is false for null, so the
            // cast to FreeFormula in the loop never yields null.
            if (rows.Any(r => !(r.Formula is FreeFormula)))
            {
                throw new ArgumentException($"All formulas must be of type {nameof(FreeFormula)} and cannot be null", nameof(rows));
            }

            // This state is shared with addCalculation through the closure: the pending text, plus
            // the factor and negation of the run's first row; addCalculation resets all three.
            var temporaryFormula = string.Empty;
            decimal? factor = null;
            var isNegative = false;

            var calculations = new List<Calculation>();

            var currentAnnotations = new List<QuantityTakeoffRow>();

            void addCalculation(RowAddress address, bool shouldExclude)
            {
                // Every trailing "=" is stripped. Example: rows "2*3+" and "4=", whose first row
                // has Factor 1.5 and IsNegative true, give "2*3+4", then "1.5*(2*3+4)", then
                // "-1*(1.5*(2*3+4))".
                var trimmedFormula = temporaryFormula.TrimEnd('=');
                temporaryFormula = string.Empty;

                if (factor.HasValue)
                {
                    trimmedFormula = factor.Value.ToString(System.Globalization.CultureInfo.InvariantCulture)
                                     + "*(" + trimmedFormula + ")";
                    factor = null;
                }

                if (isNegative)
                {
                    trimmedFormula = "-1*(" + trimmedFormula + ")";
                    isNegative = false;
                }

                var calculation = new Calculation()
                {
                    Description = address.ToString(),
                    Formula = trimmedFormula
                };

                if (shouldExclude)
                {
                    calculationsToExcludeFromTotal.Add(calculation);
                }

                // Queued annotations go in ahead of the calculation, each passed to the callback
                // with its own row. This includes the closing row when it has an explanation,
                // because rows are queued before their content is appended.
                if (currentAnnotations.Any())
                {
                    foreach (var annotation in currentAnnotations)
                    {
                        var annotationCalculation = new Calculation()
                        {
                            Description = annotation.BvbsExplanation
                        };
                        calculations.Add(annotationCalculation);
                        afterCalculationCreationCallback?.Invoke(annotation, calculations.Last());
                    }
                }

                calculations.Add(calculation);
                currentAnnotations.Clear();
            }

            foreach (var row in rows)
            {
                if (!string.IsNullOrWhiteSpace(row.BvbsExplanation))
                {
                    currentAnnotations.Add(row);
                }

                // Factor and sign are only read when no text is pending, so a formula continued
                // over several rows uses its first row's values.
                if (string.IsNullOrWhiteSpace(temporaryFormula))
                {
                    factor = row.Factor;
                    isNegative = row.IsNegative;
                }
                var freeFormulaRow = (row.Formula as FreeFormula);
                temporaryFormula += freeFormulaRow.Content?.TrimEnd() ?? string.Empty;
                if (temporaryFormula.EndsWith("=", StringComparison.OrdinalIgnoreCase))
                {
                    addCalculation(row.Address, !row.Mark.RowShouldFactorIntoTotalQuantity());
                    // Last() is the formula calculation, because addCalculation appends it after
                    // any annotations.
                    afterCalculationCreationCallback?.Invoke(row, calculations.Last());
                }
            }

            // Text without a closing "=" still becomes a calculation, addressed to the last row,
            // never excluded and not passed to the callback.
            if (!string.IsNullOrWhiteSpace(temporaryFormula))
            {
                addCalculation(rows.Last().Address, shouldExclude: false);
            }

            // Remove last "+" operator from calculation
            var whyIsTheLastCalculationInvalid = calculations.LastOrDefault();
            // An empty list gives null here, which is not false, so nothing changes; otherwise all
            // trailing "+" characters are trimmed.
            if (whyIsTheLastCalculationInvalid?.Valid == false)
            {
                if (whyIsTheLastCalculationInvalid.Formula?.EndsWith("+", StringComparison.OrdinalIgnoreCase) ?? false)
                {
                    whyIsTheLastCalculationInvalid.Formula = whyIsTheLastCalculationInvalid.Formula.TrimEnd('+');
                }
            }

            return calculations;
        }
    }
}
