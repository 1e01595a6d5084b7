namespace Brineria.Ade.Api
{
    /// <summary>
    /// Callback-Methoden von der Webseite zur Applikation
    /// </summary>
    public enum AdeCallbackType
    {
        /// <summary>
        /// Keiner-Wert
        /// </summary>
        None,
        /// <summary>
        /// Export oder GAEB-Nachrichten
        /// </summary>
        Export,
        /// <summary>
        /// Export per DragAndDrop der GAEB-Nachrichten
        /// </summary>
        DragStart,
        /// <summary>
        /// Location/Seite wird gewechselt
        /// </summary>
        LocationChanged,
    }
}
