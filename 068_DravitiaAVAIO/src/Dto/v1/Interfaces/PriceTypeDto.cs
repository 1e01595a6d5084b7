namespace Dravitia.AVA.IO.Dto.v1.Interfaces
{
    /// <summary>
    /// Transfer form of the AVA model's PriceType, member for member, so the mapper converts them by name.
    /// </summary>
    public enum PriceTypeDto
    {
        GrundPreis,
        Optional,
        Alternative,
        AnzahlNachgewiesen
    }
}
