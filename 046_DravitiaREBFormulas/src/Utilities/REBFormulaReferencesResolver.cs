/*
 * Replaces address references in calculation formulas with the results of the calculations they
 * point to, across every position of a project's single service specification. Calculations are
 * indexed by description. Invalid ones are rewritten pass after pass until a pass changes nothing,
 * so chains of references resolve one level per pass.
 */
using Dravitia.AVA;
using Dravitia.AVA.Contents.ServiceSpecificationContents;
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Text.RegularExpressions;

namespace Dravitia.REB.Formulas.Utilities
{
    public class REBFormulaReferencesResolver
    {
        private readonly Project _project;

        public REBFormulaReferencesResolver(Project project)
        {
            _project = project ?? throw new ArgumentNullException(nameof(project));

            if (_project.ServiceSpecifications.Count != 1)
            {
                throw new ArgumentException("Please provide a project with exactly one service specification", nameof(project));
            }
        }

        public void ResolveREBFormulaReferences()
        {
            var allCalculations = _project
                  .ServiceSpecifications.Single()
                  .RecursiveElements()
                  .OfType<Position>()
                  .SelectMany(p => p.QuantityComponents)
                  .Where(c => !String.IsNullOrWhiteSpace(c.Formula) && !String.IsNullOrWhiteSpace(c.Description)).ToList();

            // Descriptions serve as address keys; when descriptions repeat, the first calculation
            // found wins.
            Dictionary<string, Calculation> calculationsByDescription = new Dictionary<string, Calculation>();
            foreach (var calculation in allCalculations)
            {
                if (!calculationsByDescription.ContainsKey(calculation.Description))
                {
                    calculationsByDescription.Add(calculation.Description, calculation);
                }
            }

            var invalidCalculations = allCalculations.Where(c => !c.Valid).ToList();
            // Starts at 1 only so the loop is entered; a pass with no changed formula ends it.
            int replacedCount = 1;
            while (replacedCount > 0)
            {
                replacedCount = 0;
                foreach (var calculation in invalidCalculations)
                {
                    var originalFormula = calculation.Formula;
                    // Regex.Match returns only the first address-like token (one to four digits, a
                    // capital letter, an optional digit), so each pass handles at most one token
                    // per formula.
                    foreach (var match in Regex.Match(originalFormula, @"\d?\d?\d?\d[A-Z]\d?").Captures)
                    {
                        var address = REBNumericalOrAddress.ParseREBAddress(match.ToString());
                        if (address != null
                            && calculationsByDescription.ContainsKey(address))
                        {
                            var referencedCalculation = calculationsByDescription[address];
                            if (referencedCalculation.Valid)
                            {
                                // The lookarounds prevent partial hits: token "1A" is not replaced
                                // inside "11A" or "1A2". The result is written in invariant
                                // culture, so the decimal separator is a dot.
                                calculation.Formula = Regex.Replace(
                                    calculation.Formula,
                                    @"(?<!\d)" + Regex.Escape(match.ToString()) + @"(?!\d)",
                                    referencedCalculation.Result.ToString(CultureInfo.InvariantCulture));
                                if (calculation.Formula != originalFormula)
                                {
                                    replacedCount++;
                                }
                            }
                        }
                    }
                }

                // Keeps only calculations that still report not Valid, so the next pass retries
                // just those.
                invalidCalculations = invalidCalculations.Where(c => !c.Valid).ToList();
            }
        }
    }
}
