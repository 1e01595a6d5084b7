namespace Calvobex.GoogleMap.DisplaySettings.Markers
{
    /// <summary>
    /// Marker Size
    /// </summary>
	public enum EMarkerSize
	{
        /// <summary>
        /// Small
        /// </summary>
		Small,
        /// <summary>
        /// Medium
        /// </summary>
		Medium,
        /// <summary>
        /// Large
        /// </summary>
		Large,
        /// <summary>
        /// Extra Large
        /// </summary>
		ExtraLarge
	}
}
