/*
 * Holds a gross price component's tax rate, deduction factor and net total together with five
 * derived totals. Those totals carry ReadOnly(true) metadata but still have public setters.
 */
using System.ComponentModel;

namespace Dravitia.AVA.IO.Dto.v1.Contents
{
    public class GrossPriceComponentDto
    {
        public decimal TaxRate { get; set; }
        public decimal DeductionFactor { get; set; }
        public decimal TotalNet { get; set; }
        [ReadOnly(true)]
        public decimal TotalDeducted { get; set; }
        [ReadOnly(true)]
        public decimal TotalTax { get; set; }
        [ReadOnly(true)]
        public decimal TotalGross { get; set; }
        [ReadOnly(true)]
        public decimal TotalGrossDeducted { get; set; }
        [ReadOnly(true)]
        public decimal TotalTaxDeducted { get; set; }
    }
}
