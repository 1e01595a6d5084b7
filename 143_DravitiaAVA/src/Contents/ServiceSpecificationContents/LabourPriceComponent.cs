using System.Collections.ObjectModel;

namespace Dravitia.AVA.Contents.ServiceSpecificationContents
{
    /// <summary>
    /// The labour share of a position: its time calculations under the labour label of the project.
    /// </summary>
    public class LabourPriceComponent
    {
        public string Label { get; set; }

        public decimal HourlyWage { get; set; }

        public ObservableCollection<Calculation> Values { get; } = new ObservableCollection<Calculation>();

        public ObservableCollection<Catalogue> ProjectCatalogues { get; } = new ObservableCollection<Catalogue>();
    }
}
