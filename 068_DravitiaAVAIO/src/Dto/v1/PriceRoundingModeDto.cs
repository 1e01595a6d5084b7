namespace Dravitia.AVA.IO.Dto.v1
{
    /// <summary>
    /// Transfer form of the AVA model's PriceRoundingMode, member for member, so the mapper converts them by name.
    /// </summary>
    public enum PriceRoundingModeDto
    {
        Normal
    }
}
