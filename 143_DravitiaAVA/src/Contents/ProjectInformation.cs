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

        public ItemNumberSchema ItemNumberSchema
        {
            get => _itemNumberSchema;
            set => SetProperty(ref _itemNumberSchema, value);
        }

        public ProjectInformation Copy()
        {
            return new ProjectInformation { Name = Name, DescriptionShort = DescriptionShort, ItemNumberSchema = ItemNumberSchema?.Copy() };
        }
    }

    public enum PriceRoundingMode
    {
        Normal
    }

    /// <summary>
    /// The kind of file a service specification was read from.
    /// </summary>
    public enum Origin
    {
        Unknown,
        Reb
    }
}
