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
        Outside,

        /// <summary>Left top, right top, left bottom, centre, right bottom.</summary>
        LT,
        RT,
        LB,
        CM,
        RB
    }
}
