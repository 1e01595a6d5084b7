namespace Dravitia.AVA.Contents
{
    /// <summary>
    /// The kind of a price component (wage, material, ...).
    /// </summary>
    public enum PriceComponentType
    {
    }
}
