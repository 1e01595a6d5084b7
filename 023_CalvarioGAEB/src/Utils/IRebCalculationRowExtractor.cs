/*
 * Contract that pairs a quantity takeoff row with a REB formula Calculation; it returns nothing.
 */
using Dravitia.AVA.Contents.ServiceSpecificationContents;
using Dravitia.REB.Formulas;

namespace Calvario.GAEB.Utils
{
    internal interface IRebCalculationRowExtractor
    {
        void AddCalculationRow(QuantityTakeoffRowBase row, Calculation calc);
    }
}
