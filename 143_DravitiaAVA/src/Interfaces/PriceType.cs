namespace Dravitia.AVA.Interfaces
{
    /// <summary>
    /// Whether a price counts into the totals: base, optional, alternative, or amount proven (shown for information only).
    /// </summary>
    public enum PriceType
    {
        GrundPreis,
        Optional,
        Alternative,
        AnzahlNachgewiesen
    }
}
