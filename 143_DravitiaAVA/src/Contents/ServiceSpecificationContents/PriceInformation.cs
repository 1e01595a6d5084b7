using System.Collections.ObjectModel;

namespace Dravitia.AVA.Contents.ServiceSpecificationContents
{
    /// <summary>
    /// Price settings of a service specification: hourly wage, tax rate (0 to 100), trade discounts.
    /// </summary>
    public class PriceInformation
    {
        public decimal HourlyWage { get; set; }

        public decimal TaxRate { get; set; }

        /// <summary>
        /// A lump sum for the whole service specification; zero when none is set.
        /// </summary>
        public decimal FlatSum { get; set; }

        public ObservableCollection<TradeDiscount> TradeDiscounts { get; } = new ObservableCollection<TradeDiscount>();
    }
}
