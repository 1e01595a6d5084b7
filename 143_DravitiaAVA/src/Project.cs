using Dravitia.AVA.Abstracts;
using Dravitia.AVA.Contents;
using Dravitia.AVA.Contents.ServiceSpecificationContents;
using Dravitia.AVA.Interfaces;
using Dravitia.AVA.Internal;
using Dravitia.AVA.Utilities;
using System.Collections.ObjectModel;
using System.Collections.Specialized;
using System.Linq;

namespace Dravitia.AVA
{
    /// <summary>
    /// The project element is the main container of this library.
    /// While each ServiceSpecification is usually written in a separate GAEB XML file,
    /// the project element serves as container of several ServiceSpecifications and allows
    /// project-based information as well as exports.
    /// </summary>
    public class Project : IdElement
    {
        /// <summary>
        /// The default value for <see cref="PriceAccuracy"/> if not disabled
        /// </summary>
        public const int DEFAULT_PRICE_ACCURACY = 3;

        public const PriceRoundingMode DEFAULT_ROUNDING_MODE = PriceRoundingMode.Normal;

        private string _gaebXmlId;
        private ProjectInformation _projectInformation;
        private ObservableCollection<ServiceSpecification> _serviceSpecifications;
        private readonly PriceAccuracyMessenger _priceAccuracyMessenger = new PriceAccuracyMessenger();

        public Project()
        {
            // The messenger is shared with every ServiceSpecification, so its changes are
            // re-raised here under the Project's own property names to keep bindings on Project in
            // sync.
            _priceAccuracyMessenger.PropertyChanged += (s, e) =>
            {
                if (e.PropertyName == nameof(PriceAccuracyMessenger.PriceAccuracy))
                {
                    OnPropertyChanged(nameof(PriceAccuracy));
                }
                if (e.PropertyName == nameof(PriceAccuracyMessenger.RoundingMode))
                {
                    // The messenger property is RoundingMode but the Project property is
                    // PriceRoundingMode, so the name is mapped rather than forwarded as is.
                    OnPropertyChanged(nameof(PriceRoundingMode));
                }
                if (e.PropertyName == nameof(PriceAccuracyMessenger.ForceStrictTotals))
                {
                    OnPropertyChanged(nameof(ForceStrictTotals));
                }
            };
        }

        /// <summary>
        /// The number of decimals used in price calculation. Values from 0 to 4 are common in GAEB.
        /// </summary>
        public int PriceAccuracy
        {
            get => _priceAccuracyMessenger.PriceAccuracy;
            set => _priceAccuracyMessenger.PriceAccuracy = value;
        }

        /// <summary>
        /// The mode indicating how price rounding is handled.
        /// </summary>
        public PriceRoundingMode PriceRoundingMode
        {
            get => _priceAccuracyMessenger.RoundingMode;
            set => _priceAccuracyMessenger.RoundingMode = value;
        }

        /// <summary>
        /// Indicates whether group sums are rounded over all child elements, or calculated with rounded unit prices.
        /// This only has an effect if <see cref="PriceAccuracy"/> is bigger than zero.
        /// </summary>
        public bool ForceStrictTotals
        {
            get => _priceAccuracyMessenger.ForceStrictTotals;
            set => _priceAccuracyMessenger.ForceStrictTotals = value;
        }

        /// <summary>
        /// Contains project-specific information such as project name or description.
        /// Part of all phases, so it is an element of project, since phases are so far not implemented
        /// as a collection in this library.
        /// </summary>
        public ProjectInformation ProjectInformation
        {
            // The getter assigns through the setter rather than the field, so a lazily created
            // ProjectInformation is also pushed to every ServiceSpecification.
            get => _projectInformation ?? (ProjectInformation = new ProjectInformation());
            set
            {
                if (SetProperty(ref _projectInformation, value))
                {
                    PropagateProjectInformation();
                }
            }
        }

        /// <summary>
        /// Gives every non-null ServiceSpecification the same ProjectInformation instance and the
        /// shared messenger, so rounding settings stay identical across all bills. Specifications
        /// already holding this ProjectInformation are skipped, which also skips their messenger
        /// assignment.
        /// </summary>
        private void PropagateProjectInformation()
        {
            foreach (var currentServSpec in ServiceSpecifications.Where(currentServSpec => currentServSpec != null && currentServSpec.ProjectInformation != ProjectInformation))
            {
                currentServSpec.ProjectInformation = ProjectInformation;
                currentServSpec.PriceAccuracyMessenger = _priceAccuracyMessenger;
            }
        }

        public ObservableCollection<ServiceSpecification> ServiceSpecifications
        {
            // As with ProjectInformation, lazy creation goes through the setter so the
            // collection-changed handler is attached on first access.
            get => _serviceSpecifications ?? (ServiceSpecifications = new ObservableCollection<ServiceSpecification>());
            internal set
            {
                // The handler passed here is hooked to the collection's CollectionChanged event;
                // OnDispose unhooks it again.
                if (SetProperty(ref _serviceSpecifications, value, ServiceSpecifications_CollectionChanged))
                {
                    PropagateProjectInformation();
                }
            }
        }

        public string GaebXmlId
        {
            get => _gaebXmlId;
            set => SetProperty(ref _gaebXmlId, value);
        }

        /// <summary>
        /// Only additions and replacements need propagation; removals and resets carry no new items
        /// and are ignored.
        /// </summary>
        private void ServiceSpecifications_CollectionChanged(object sender, NotifyCollectionChangedEventArgs e)
        {
            if (e.NewItems == null)
            {
                return;
            }
            PropagateProjectInformation();
        }

        protected override void OnDispose()
        {
            // Reading ServiceSpecifications here creates an empty collection if none existed yet,
            // so the unsubscription always has a target.
            ServiceSpecifications.CollectionChanged -= ServiceSpecifications_CollectionChanged;
            base.OnDispose();
        }

        public Project Copy(bool keepId = true)
        {
            return this.CopyProject(keepId);
        }
    }

    /// <summary>
    /// This class serves only to enabled two-way-binding of dependent .NET properties for Project.
    /// Also, this avoids having the public part of the API populated by too many empty interfaces and properties.
    /// </summary>
    internal class PriceAccuracyMessenger : BindableBase
    {
        /// <summary>
        /// Defaults match the Project constants, so a new Project reports 3 decimals and normal
        /// rounding, with strict totals on.
        /// </summary>
        private int _priceAccuracy = Project.DEFAULT_PRICE_ACCURACY;
        private PriceRoundingMode _roundingMode = Project.DEFAULT_ROUNDING_MODE;
        private bool _forceStrictTotals = true;

        public int PriceAccuracy
        {
            get => _priceAccuracy;
            set => SetProperty(ref _priceAccuracy, value);
        }

        public PriceRoundingMode RoundingMode
        {
            get => _roundingMode;
            set => SetProperty(ref _roundingMode, value);
        }

        public bool ForceStrictTotals
        {
            get => _forceStrictTotals;
            set => SetProperty(ref _forceStrictTotals, value);
        }
    }
}
