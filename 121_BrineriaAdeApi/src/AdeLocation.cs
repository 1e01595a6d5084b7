namespace Brineria.Ade.Api
{
    /// <summary>
    /// Location-Ange (Seite)
    /// </summary>
    public enum AdeLocation
    {
        /// <summary>
        /// Unbekannt
        /// </summary>
        Unkown,
        /// <summary>
        /// Startseite
        /// </summary>
        StartPage,
        /// <summary>
        /// Katalog
        /// </summary>
        Catalog,
        /// <summary>
        /// News
        /// </summary>
        News,
        /// <summary>
        /// Mein Konto
        /// </summary>
        MyAccount,
    }
}
