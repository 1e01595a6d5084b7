/*
 * Maps each QuantityTakeoffRowMark to whether its row counts toward the total: None, PositionTotal
 * and Estimate do; TextRow, TemporaryValue and Subtotal don't; any other value, such as an
 * undefined integer cast to the enum, throws ArgumentException.
 */
using System;

namespace Dravitia.REB.Formulas
{
    public static class QuantityTakeoffRowMarkExtensions
    {
        public static bool RowShouldFactorIntoTotalQuantity(this QuantityTakeoffRowMark mark)
        {
            switch (mark)
            {
                case QuantityTakeoffRowMark.None:
                case QuantityTakeoffRowMark.PositionTotal:
                case QuantityTakeoffRowMark.Estimate:
                    return true;
                case QuantityTakeoffRowMark.TextRow:
                case QuantityTakeoffRowMark.TemporaryValue:
                case QuantityTakeoffRowMark.Subtotal:
                    return false;
            }
            throw new ArgumentException("The given value is no valid enum value", nameof(mark));
        }
    }
}
