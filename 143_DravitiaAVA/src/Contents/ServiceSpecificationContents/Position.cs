using Dravitia.AVA.Abstracts;
using Dravitia.AVA.Interfaces;
using System.Collections.Generic;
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

        public ObservableCollection<Calculation> QuantityComponents { get; } = new ObservableCollection<Calculation>();

        public ObservableCollection<PriceComponent> PriceComponents { get; } = new ObservableCollection<PriceComponent>();

        /// <summary>
        /// Labour calculations by their key (e.g. the wage group).
        /// </summary>
        public Dictionary<string, Calculation> LabourComponents { get; } = new Dictionary<string, Calculation>();
    }
}
