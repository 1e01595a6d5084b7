/*
 * A labour price component: label, hourly wage, calculation values and catalogues, with price and
 * total time marked read-only.
 */
using System.Collections.Generic;
using System.ComponentModel;

namespace Dravitia.AVA.IO.Dto.v1.Contents.ServiceSpecificationContents
{
    public class LabourPriceComponentDto
    {
        public string Label { get; set; }

        /// <summary>
        /// ReadOnly is metadata only; Price and TotalTime keep public setters.
        /// </summary>
        [ReadOnly(true)]
        public decimal Price { get; set; }

        public decimal HourlyWage { get; set; }

        public List<CalculationDto> Values { get; set; }

        public bool UseOwnHourlyWage { get; set; }

        [ReadOnly(true)]
        public decimal TotalTime { get; set; }

        public List<CatalogueDto> ProjectCatalogues { get; set; }
    }
}
