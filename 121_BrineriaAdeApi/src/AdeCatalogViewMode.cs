namespace Brineria.Ade.Api
{
    /// <summary>
    /// Modus wie der Katalog angezeigt werden soll
    /// </summary>
    public enum AdeCatalogViewMode
    {
        /// <summary>
        /// Standardansicht
        /// </summary>
        Default,
        /// <summary>
        /// Standardansicht ohne Linke Seite (die Liste)
        /// </summary>
        WithoutList,
        /// <summary>
        /// Baumansicht
        /// </summary>
        Tree,
        /// <summary>
        /// Artikelsuche
        /// </summary>
        SearchArticle,
    }
}
