using System.Collections.ObjectModel;

namespace Dravitia.AVA.Contents.ServiceSpecificationContents
{
    /// <summary>
    /// A reference from an element into one of the project catalogues.
    /// </summary>
    public class CatalogueReference
    {
        public ObservableCollection<Catalogue> ProjectCatalogues { get; } = new ObservableCollection<Catalogue>();
    }
}
