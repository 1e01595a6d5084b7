/*
 * Carries project-wide settings shared by the project's service specifications, with change
 * notifications on Name, DescriptionShort and ItemNumberSchema only. Copy builds a separate
 * instance: the schema and buyer through their own Copy, the list and dictionary refilled.
 */
using System.Collections.Generic;
using Dravitia.AVA.Abstracts;

namespace Dravitia.AVA.Contents
{
    /// <summary>
    /// Project-wide data shared by all service specifications of a project.
    /// </summary>
    public class ProjectInformation : BindableBase
    {
        private string _name;
        private string _descriptionShort;
        private ItemNumberSchema _itemNumberSchema;

        public string Name
        {
            get => _name;
            set => SetProperty(ref _name, value);
        }

        public string DescriptionShort
        {
            get => _descriptionShort;
            set => SetProperty(ref _descriptionShort, value);
        }

        /// <summary>
        /// A plain auto-property, so changes raise no PropertyChanged, unlike Name.
        /// </summary>
        public string Description { get; set; }

        public ItemNumberSchema ItemNumberSchema
        {
            get => _itemNumberSchema;
            set => SetProperty(ref _itemNumberSchema, value);
        }

        /// <summary>
        /// Labels of the price components (wage, material, ...) that positions of the project use.
        /// </summary>
        public List<string> PriceComponents { get; set; } = new List<string>();

        public PartyInformation Buyer { get; set; }

        /// <summary>
        /// Currency sign for price formats, e.g. "€"; empty for none.
        /// </summary>
        public string CurrencyShort { get; set; }

        public string LabourTimeLabel { get; set; }

        /// <summary>
        /// Get-only, so Copy cannot assign it and fills the copy's dictionary entry by entry
        /// instead.
        /// </summary>
        public Dictionary<string, PriceComponentType> PriceComponentTypes { get; } = new Dictionary<string, PriceComponentType>();

        public ProjectInformation Copy()
        {
            // A null schema or buyer stays null in the copy; PriceComponents gets a new list, so
            // adding labels to one does not affect the other.
            var copy = new ProjectInformation
            {
                Name = Name,
                DescriptionShort = DescriptionShort,
                Description = Description,
                ItemNumberSchema = ItemNumberSchema?.Copy(),
                Buyer = Buyer?.Copy(),
                CurrencyShort = CurrencyShort,
                LabourTimeLabel = LabourTimeLabel,
                PriceComponents = new List<string>(PriceComponents)
            };
            // The copy's dictionary starts empty and the source keys are unique, so Add meets no
            // duplicate key here.
            foreach (var type in PriceComponentTypes)
            {
                copy.PriceComponentTypes.Add(type.Key, type.Value);
            }

            return copy;
        }
    }
}
