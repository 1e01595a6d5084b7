namespace Dravitia.AVA
{
    /// <summary>
    /// How prices are rounded to the price accuracy.
    /// </summary>
    public enum PriceRoundingMode
    {
        Normal
    }
}
