/*
 * Plain data holder for one quantity takeoff entry: item number, description, formula and decimal
 * quantity.
 */
namespace Calvario.GAEB.DataClasses
{
    internal class QuantityTakeoff
    {
        public string PosItemNumber { get; set; }

        public string Description { get; set; }

        public string Formula { get; set; }

        public decimal Quantity { get; set; }
    }
}
