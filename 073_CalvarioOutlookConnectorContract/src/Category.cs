/*
 * Pairs a category name with its CategoryColor; both must be set.
 */
namespace Calvario.OutlookConnector.Contract.Models
{
    public class Category
    {
        public required string Name { get; set; }
        public required CategoryColor Color { get; set; }
    }
}
