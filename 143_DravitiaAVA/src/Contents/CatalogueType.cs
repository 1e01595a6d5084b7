namespace Dravitia.AVA.Contents
{
    /// <summary>
    /// The kind of a catalogue.
    /// </summary>
    public enum CatalogueType
    {
    }
}
