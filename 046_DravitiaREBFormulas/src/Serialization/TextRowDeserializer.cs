/*
 * Converts text rows into Calculation objects, one per row and in the same order, each carrying
 * only the row text as its description. The optional callback runs right after each calculation is
 * added, so the caller can link the source row to its calculation.
 */
using Dravitia.AVA.Contents.ServiceSpecificationContents;
using System;
using System.Collections.Generic;

namespace Dravitia.REB.Formulas.Serialization
{
    public static class TextRowDeserializer
    {
        public static List<Calculation> ConvertRowsToCalculations(List<TextRow> textRows, Action<QuantityTakeoffRowBase, Calculation> afterCalculationCreationCallback = null)
        {
            if (textRows == null)
            {
                throw new ArgumentNullException(nameof(textRows));
            }

            var calculations = new List<Calculation>();
            foreach (var textRow in textRows)
            {
                var newCalculation = new Calculation
                {
                    Description = textRow.Text
                };

                calculations.Add(newCalculation);
                afterCalculationCreationCallback?.Invoke(textRow, newCalculation);
            }

            return calculations;
        }
    }
}
