using Dravitia.AVA.Abstracts;
using Dravitia.AVA.Interfaces;

namespace Dravitia.AVA.Contents.ServiceSpecificationContents
{
    /// <summary>
    /// A group (Titel, Los) of a service specification with its own item number.
    /// </summary>
    public class ServiceSpecificationGroup : ElementContainerBase, INumberedElement
    {
        private ItemNumber _itemNumber = new ItemNumber();

        public string ShortText { get; set; }

        public bool IsLot => ItemNumber?.IsLot == true;

        public System.Collections.ObjectModel.ObservableCollection<CatalogueReference> CatalogueReferences { get; } = new System.Collections.ObjectModel.ObservableCollection<CatalogueReference>();

        public PriceType PriceType { get; set; }

        /// <summary>
        /// 0 to 100: the deduction the overview sheet shows for the group.
        /// </summary>
        public decimal DeductionFactor { get; set; }

        public ItemNumber ItemNumber
        {
            get => _itemNumber;
            set => SetProperty(ref _itemNumber, value);
        }
    }
}
