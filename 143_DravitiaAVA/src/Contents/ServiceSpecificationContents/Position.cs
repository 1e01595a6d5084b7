using Dravitia.AVA.Abstracts;
using Dravitia.AVA.Interfaces;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Collections.ObjectModel;

namespace Dravitia.AVA.Contents.ServiceSpecificationContents
{
    /// <summary>
    /// A position of a service specification: item number, texts, quantity and price components.
    /// </summary>
    public class Position : IdElement, INumberedElement
    {
        private ItemNumber _itemNumber;
        private string _longText;
        private decimal? _quantityOverride;
        private decimal? _unitPriceOverride;

        public Position()
        {
            ItemNumber = new ItemNumber();
        }

        public ItemNumber ItemNumber
        {
            get => _itemNumber;
            set
            {
                if (SetProperty(ref _itemNumber, value) && value != null)
                {
                    value.IsAttachedToPosition = true;
                }
            }
        }

        public string LongText
        {
            get => _longText;
            set => SetProperty(ref _longText, value);
        }

        public string GaebXmlId { get; set; }

        public string ShortText { get; set; }

        public string AddendumNumber { get; set; }

        /// <summary>
        /// The position whose description this repetition position repeats.
        /// </summary>
        public Guid? RepetitionTo { get; set; }

        public string HtmlLongText { get; set; }

        public PriceType PriceType { get; set; }

        public bool UseDifferentTaxRate { get; set; }

        /// <summary>
        /// 0 to 100, used instead of the tax rate of the service specification when UseDifferentTaxRate is set.
        /// </summary>
        public decimal TaxRate { get; set; }

        /// <summary>
        /// The sum of the quantity calculations, unless a quantity was set.
        /// </summary>
        public decimal Quantity => _quantityOverride ?? QuantityComponents.Where(c => c.Valid).Sum(c => c.Result);

        /// <summary>
        /// The sum of the price component prices, unless a unit price was set.
        /// </summary>
        public decimal UnitPrice => _unitPriceOverride ?? PriceComponents.Sum(c => c.Price);

        public decimal TotalPrice => Math.Round(Quantity * UnitPrice, 2, MidpointRounding.AwayFromZero);

        /// <summary>
        /// 0 to 100: the share taken off the total price.
        /// </summary>
        public decimal DeductionFactor { get; set; }

        public decimal DeductedPrice => Math.Round(TotalPrice * (1 - DeductionFactor / 100m), 2, MidpointRounding.AwayFromZero);

        public string UnitTag { get; set; }

        public bool AmountToBeEnteredByBidder { get; set; }

        public ObservableCollection<SubDescription> SubDescriptions { get; } = new ObservableCollection<SubDescription>();

        public void SetQuantity(decimal quantity) => _quantityOverride = quantity;

        public void SetUnitPrice(decimal unitPrice) => _unitPriceOverride = unitPrice;

        internal void CopyPriceStateTo(Position target)
        {
            target._quantityOverride = _quantityOverride;
            target._unitPriceOverride = _unitPriceOverride;
        }

        /// <summary>
        /// Drops the quantity and price calculations and any set quantity or unit price; the price components stay.
        /// </summary>
        public void ClearPricesAndQuantities()
        {
            QuantityComponents.Clear();
            foreach (var priceComponent in PriceComponents)
            {
                priceComponent.Values.Clear();
            }
            LabourComponents.Values.Clear();
            _quantityOverride = null;
            _unitPriceOverride = null;
        }

        public ObservableCollection<Calculation> QuantityComponents { get; } = new ObservableCollection<Calculation>();

        public ObservableCollection<PriceComponent> PriceComponents { get; } = new ObservableCollection<PriceComponent>();

        /// <summary>
        /// Labour calculations of the position.
        /// </summary>
        public LabourPriceComponent LabourComponents { get; } = new LabourPriceComponent();
    }
}
