namespace Brineria.Ade.Api
{
    /// <summary>
    /// Leistungsverzeichnis-Exportformate
    /// </summary>
    public enum AdeExportFormat
    {
        /// <summary>
        /// GAEB-XML wie sie von Ades Standardexport bereitgestellt werden
        /// </summary>
        GaebXml,
        /// <summary>
        /// Brineria-GAEB-XML
        /// </summary>
        BrineriaGaebXml,
        /// <summary>
        /// Altes XML, wir in Lose 1 verwendet
        /// </summary>
        [System.Obsolete("Altes XML-Format. Soll nicht mehr verwendet werden")]
        XmlDb,
        /// <summary>
        /// ÖNorm-B 2061 P1-6 oder P77
        /// </summary>
        ONorm,
        /// <summary>
        /// Gaeb 90
        /// </summary>
        Gaeb90,
        /// <summary>
        /// Gaeb 2000
        /// </summary>
        Gaeb2000,
        /// <summary>
        /// Datanorm 5.0-Datei
        /// </summary>
        Datanorm,
        /// <summary>
        /// Pdf-Datei
        /// </summary>
        Pdf,
        /// <summary>
        /// Worddatei im aktuellen Format (2007)
        /// </summary>
        Word,
        /// <summary>
        /// Worddatei im Altenformat (97)
        /// </summary>
        Word97,
        /// <summary>
        /// Exceldatei
        /// </summary>
        Excel,
        /// <summary>
        /// Textdatei
        /// </summary>
        Text,
        /// <summary>
        /// Zip-Archiv: GAEB-XML mit den Bildern der Positionen
        /// </summary>
        Zip
    }
}
