namespace Brineria.Ade.Api
{
    /// <summary>
    /// Die einzelnen Quellen des Ade-Exports
    /// </summary>
    public enum AdeExportSource
    {
        /// <summary>
        /// Allgemeine LVs aus der Liste
        /// </summary>
        List,
        /// <summary>
        /// Markierte LVs in der Liste
        /// </summary>
        Marked,
        /// <summary>
        /// Aktuell geöffnetes LV
        /// </summary>
        Current,
        /// <summary>
        /// Eine einzelne Position
        /// </summary>
        Position,
    }
}
