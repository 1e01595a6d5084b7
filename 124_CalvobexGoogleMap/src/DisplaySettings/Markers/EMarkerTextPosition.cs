namespace Calvobex.GoogleMap.DisplaySettings.Markers
{
    /// <summary>
    /// Location of the text in a marker
    /// </summary>
    public enum EMarkerTextPosition
    {
        /// <summary>
        /// Text is in the marker.
        /// </summary>
        Inside,

        /// <summary>
        /// Text is outside the marker.
        /// </summary>
        Outside
    }
}
