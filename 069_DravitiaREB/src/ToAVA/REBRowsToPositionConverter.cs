/*
 * Builds one Position from rows that share an item number. The item number is created from the
 * first row with the given schema. REBRowGrouper splits the rows into groups, and each group is
 * turned by REBRowConverter into calculations that are added in group order. The long text is
 * built afterwards from all rows in their original order. The exclusion set and callback are not
 * used here and are passed straight through to REBRowConverter, so the caller shares one set
 * across every position.
 */
using Dravitia.AVA.Contents;
using Dravitia.AVA.Contents.ServiceSpecificationContents;
using Dravitia.REB.Formulas;
using System;
using System.Collections.Generic;
using System.Linq;

namespace Dravitia.REB.ToAVA
{
    public class REBRowsToPositionConverter
    {
        private readonly List<QuantityTakeoffRowBase> _rows;
        private readonly ItemNumberSchema _itemNumberSchema;
        private readonly HashSet<Calculation> _calculationsToExcludeFromTotal;

        private readonly Action<QuantityTakeoffRowBase, Calculation> _afterCalculationCreationCallback;

        /// <summary>
        /// This overload passes a null callback.
        /// </summary>
        public REBRowsToPositionConverter(List<QuantityTakeoffRowBase> rows, ItemNumberSchema itemNumberSchema, HashSet<Calculation> calculationsToExcludeFromTotal)
            : this(rows, itemNumberSchema, calculationsToExcludeFromTotal, null) { }

        public REBRowsToPositionConverter(List<QuantityTakeoffRowBase> rows, ItemNumberSchema itemNumberSchema, HashSet<Calculation> calculationsToExcludeFromTotal, Action<QuantityTakeoffRowBase, Calculation> afterCalculationCreationCallback)
        {
            _rows = rows;
            _itemNumberSchema = itemNumberSchema;
            _calculationsToExcludeFromTotal = calculationsToExcludeFromTotal;
            _afterCalculationCreationCallback = afterCalculationCreationCallback;
        }

        /// <summary>
        /// Converts the rows to a position with all its calculations. 
        /// Expects that the rows all share the same item number.
        /// </summary>
        public Position ConvertRowsToPosition()
        {
            // With an empty list, firstRow is null and the ItemNumber is built from a null string.
            var firstRow = _rows.FirstOrDefault();
            // Prepare position
            var currentPosition = new Position
            {
                ItemNumber = new ItemNumber(_itemNumberSchema, firstRow?.ItemNumber)
            };

            var groupedRows = REBRowGrouper.GroupRowsByTypeAndFormula(_rows);

            foreach (var rowList in groupedRows)
            {
                var calculations = REBRowConverter.ConvertRowsToCalculations(rowList, _calculationsToExcludeFromTotal, _afterCalculationCreationCallback);
                foreach (var calculation in calculations)
                {
                    currentPosition.QuantityComponents.Add(calculation);
                }
            }

            // Uses the original ungrouped rows, so the text keeps the row order rather than the
            // grouping order.
            currentPosition.LongText = PositionLongTextReader.GetPositionLongTextFromREBRows(_rows);

            return currentPosition;
        }
    }
}
