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

        public ItemNumber ItemNumber
        {
            get => _itemNumber;
            set => SetProperty(ref _itemNumber, value);
        }
    }
}
