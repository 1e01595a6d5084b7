using Dravitia.AVA.Abstracts;

namespace Dravitia.AVA.Contents.ServiceSpecificationContents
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

        public ItemNumberSchema ProjectItemNumberSchema => ProjectInformation?.ItemNumberSchema;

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
    }
}
