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
		ExtraLarge,
        // Pixel sizes: the drawing code casts the size to int for the "D2" shape keys (BM.36 …).
		S16 = 16,
		S20 = 20,
		S24 = 24,
		S28 = 28,
		S32 = 32,
		S36 = 36,
		S40 = 40,
		S44 = 44,
		S48 = 48,
		S52 = 52,
		S56 = 56,
		S60 = 60,
		S64 = 64,
		Square = 100
	}
}
