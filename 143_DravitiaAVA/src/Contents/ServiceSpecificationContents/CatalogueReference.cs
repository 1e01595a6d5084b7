using System.Collections.ObjectModel;

namespace Dravitia.AVA.Contents.ServiceSpecificationContents
{
    /// <summary>
    /// A reference from an element into one of the project catalogues.
    /// </summary>
    public class CatalogueReference
    {
        public string CatalogueReferenceKey { get; set; }

        public System.Guid CatalogueReferenceId { get; set; }

        public ObservableCollection<Catalogue> ProjectCatalogues { get; } = new ObservableCollection<Catalogue>();
    }
}
