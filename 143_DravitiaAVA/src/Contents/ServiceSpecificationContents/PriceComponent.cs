using System.Collections.Generic;

namespace Dravitia.AVA.Contents.ServiceSpecificationContents
{
    /// <summary>
    /// One kind of price share of a position (wage, material, …) with its calculations.
    /// </summary>
    public class PriceComponent
    {
        public string Label { get; set; }

        public decimal Price { get; set; }

        public List<Calculation> Values { get; } = new List<Calculation>();
    }
}
