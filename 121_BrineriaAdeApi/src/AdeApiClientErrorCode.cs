namespace Brineria.Ade.Api
{
    /// <summary>
    /// Schnittstellen-Fehlercodes für Ade-Kommunikation zwischen Ade Api-Client und Ade Api-Server
    /// </summary>
    public enum AdeApiClientErrorCode
    {
        /// <summary>
        /// Unbekannter Fehler
        /// </summary>
        Unknown = 600,
        /// <summary>
        /// Der Ade Api-Client ist noch nicht mit der Ade Api verbunden
        /// </summary>
        NotConnected = 602,
        /// <summary>
        /// Fehler in der Kommunikation zwischen Ade Api-Client und Ade Api-Server
        /// </summary>
        Communication = 603,
    }
}
