using Dravitia.AVA.Interfaces;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using Dravitia.AVA.Abstracts;
using Dravitia.AVA.Contents.ServiceSpecificationContents;

namespace Dravitia.AVA.Contents
{
    /// <summary>
    /// One bill of quantities (Leistungsverzeichnis): the element tree below the project.
    /// </summary>
    public class ServiceSpecification : ElementContainerBase
    {
        private ProjectInformation _projectInformation;
        private string _contractIdentifier;
        private Origin _origin;
        private PartyInformation _bidder;

        public ProjectInformation ProjectInformation
        {
            get => _projectInformation;
            set => SetProperty(ref _projectInformation, value);
        }

        /// <summary>
        /// Shared with the project, so price accuracy and rounding are the same in all bills.
        /// </summary>
        internal PriceAccuracyMessenger PriceAccuracyMessenger { get; set; }

        public ItemNumberSchema ProjectItemNumberSchema
        {
            get => ProjectInformation?.ItemNumberSchema;
            set => ProjectInformation.ItemNumberSchema = value;
        }

        public string ContractIdentifier
        {
            get => _contractIdentifier;
            set => SetProperty(ref _contractIdentifier, value);
        }

        public Origin Origin
        {
            get => _origin;
            set => SetProperty(ref _origin, value);
        }

        public PartyInformation Bidder
        {
            get => _bidder;
            set => SetProperty(ref _bidder, value);
        }

        public string Name { get; set; }

        public string Description { get; set; }

        public string OriginDetail { get; set; }

        public DateTime? PlannedExecutionStart { get; set; }

        public DateTime? PlannedExecutionEnd { get; set; }

        public DateTime CreationDate { get; set; } = DateTime.Now;

        /// <summary>
        /// 0 to 100: the share taken off the total price.
        /// </summary>
        public decimal DeductionFactor { get; set; }

        /// <summary>
        /// The lump sum when one is set, else the deducted prices of the base positions (optional and
        /// alternative positions and amounts shown for information don't count).
        /// </summary>
        public decimal TotalPrice => PriceInformation.FlatSum != 0m ? PriceInformation.FlatSum
            : RecursiveElements().OfType<Position>().Where(p => p.PriceType == PriceType.GrundPreis).Sum(p => p.DeductedPrice);

        /// <summary>
        /// Clears every position; each keeps or gets one price component per project price component label, and at
        /// least one, to take the prices read in afterwards.
        /// </summary>
        public void ClearPricesAndQuantities()
        {
            foreach (var position in RecursiveElements().OfType<Position>())
            {
                position.ClearPricesAndQuantities();
                foreach (var label in (ProjectPriceComponents ?? new List<string>()).Where(l => position.PriceComponents.All(c => c.Label != l)))
                {
                    position.PriceComponents.Add(new PriceComponent { Label = label });
                }
                if (!position.PriceComponents.Any())
                {
                    position.PriceComponents.Add(new PriceComponent());
                }
            }
        }

        public PriceInformation PriceInformation { get; set; } = new PriceInformation();

        public decimal ProjectTaxRate
        {
            get => PriceInformation.TaxRate;
            set => PriceInformation.TaxRate = value;
        }

        public decimal ProjectHourlyWage => PriceInformation.HourlyWage;

        public List<string> ProjectPriceComponents => ProjectInformation?.PriceComponents;

        public ObservableCollection<Catalogue> ProjectCatalogues { get; } = new ObservableCollection<Catalogue>();

        /// <summary>
        /// Gross totals of the positions, one entry per tax rate.
        /// </summary>
        public List<GrossPriceComponent> TotalPriceGrossByTaxRate => RecursiveElements().OfType<Position>()
            .GroupBy(p => p.UseDifferentTaxRate ? p.TaxRate : ProjectTaxRate)
            .Select(g => new GrossPriceComponent { TaxRate = g.Key, TotalNet = g.Sum(p => p.TotalPrice), TotalGross = g.Sum(p => p.TotalPrice) * (1 + g.Key / 100m) })
            .ToList();

        /// <summary>
        /// Set while a whole tree is read in, so elements are added without per-element checks.
        /// </summary>
        public bool IgnoreChildPriceUpdates { get; set; }

        public bool IgnoreDuplicateElementIds { get; set; }

        public bool IgnoreDuplicateItemNumbers { get; set; }
    }
}
