namespace Dravitia.AVA.Contents
{
    /// <summary>
    /// Net and gross total of the positions under one tax rate.
    /// </summary>
    public class GrossPriceComponent
    {
        public decimal TaxRate { get; set; }

        public decimal TotalNet { get; set; }

        public decimal TotalGross { get; set; }
    }
}
