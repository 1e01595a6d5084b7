/*
 * Collects calculations reported during a REB read, grouped by their row. The reader calls
 * AddCalculationRow once per created calculation, and afterwards GaebService reads CalculationRows
 * to get the row addresses.
 */
using Dravitia.AVA.Contents.ServiceSpecificationContents;
using Dravitia.REB.Formulas;
using System.Collections.Generic;

namespace Calvario.GAEB.Utils
{
    internal class RebCalculationRowExtractor : IRebCalculationRowExtractor
    {
        public Dictionary<QuantityTakeoffRowBase, List<Calculation>> CalculationRows = new Dictionary<QuantityTakeoffRowBase, List<Calculation>>();

        public void AddCalculationRow(QuantityTakeoffRowBase row, Calculation calc)
        {
            // A row that is seen again as an equal key adds its calculation to the existing list
            // instead of creating a new entry.
            if (!CalculationRows.TryGetValue(row, out List<Calculation> calcs))
            {
                calcs = new List<Calculation>();
                CalculationRows.Add(row, calcs);
            }
            calcs.Add(calc);
        }
    }
}
