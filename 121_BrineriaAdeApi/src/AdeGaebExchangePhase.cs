namespace Brineria.Ade.Api
{
    /// <summary>
    /// GAEB-Austauschphase
    /// </summary>
    public enum AdeGaebExchangePhase
    {
        /// <summary>
        /// Defaultwert / Nicht gesetzt
        /// </summary>
        Default,
        /// <summary>
        /// X-80/G80 - ausschließlich Stammdaten
        /// </summary>
        D80,
        /// <summary>
        /// X-81/G81 - Stammdaten + Leistungsverzeichnis
        /// </summary>
        D81,
        /// <summary>
        /// X-82/G82 Stammdaten + Leistungsverzeichnis + Angebotsabgabe
        /// </summary>
        D82,
        /// <summary>
        /// X-83/G83 Stammdaten + Leistungsverzeichnis + Angebotsabgabe + Zuschlagserteilung
        /// </summary>
        D83,
        /// <summary>
        /// X-82, derselbe Wert wie D82
        /// </summary>
        X82 = D82,
    }
}
