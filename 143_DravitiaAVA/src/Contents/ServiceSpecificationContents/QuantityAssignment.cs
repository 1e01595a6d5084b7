using System.Collections.ObjectModel;

namespace Dravitia.AVA.Contents.ServiceSpecificationContents
{
    /// <summary>
    /// Assigns part of the quantity of a position to catalogue entries.
    /// </summary>
    public class QuantityAssignment
    {
        public ObservableCollection<Catalogue> ProjectCatalogues { get; } = new ObservableCollection<Catalogue>();

        public ObservableCollection<CatalogueReference> CatalogueReferences { get; } = new ObservableCollection<CatalogueReference>();
    }
}
