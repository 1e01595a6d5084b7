namespace Brineria.Ade.Api
{
    /// <summary>
    /// Die einzelnen Startlocations
    /// </summary>
    public enum AdeStartLocation
    {
        /// <summary>
        /// Die Ade-Startseite
        /// </summary>
        StartPage,
        /// <summary>
        /// Der Ade-Katalog
        /// </summary>
        Catalog,
    }
}
