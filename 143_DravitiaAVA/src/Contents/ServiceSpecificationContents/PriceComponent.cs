using System.Collections.Generic;
using System.Linq;

namespace Dravitia.AVA.Contents.ServiceSpecificationContents
{
    /// <summary>
    /// One kind of price share of a position (wage, material, …) with its calculations.
    /// </summary>
    public class PriceComponent
    {
        public string Label { get; set; }

        /// <summary>
        /// The sum of the valid calculations.
        /// </summary>
        public decimal Price => Values.Where(c => c.Valid).Sum(c => c.Result);

        public List<Calculation> Values { get; } = new List<Calculation>();
    }
}
