namespace Dravitia.AVA.Contents
{
    /// <summary>
    /// The kind of a catalogue.
    /// </summary>
    public enum CatalogueType
    {
        UNDEFINED,
        CALL_OFF_CATALOGUE,
        PROJECT_DATA_BANK,
        PROJECT_TEMPLATE,
        SUPPLIER_CATALOGUE,
    }
}
