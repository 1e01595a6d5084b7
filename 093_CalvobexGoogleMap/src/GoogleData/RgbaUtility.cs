namespace Calvobex.GoogleMap.GoogleData
{
    using System.Windows.Media;

    /// <summary>
    /// Utilities for the Rgba.
    /// </summary>
    public static class RgbaUtility
    {
        /// <summary>
        /// Convert the Rgba into media color.
        /// </summary>
        /// <param name="rgba">Convert Rgba to media color.</param>
        /// <returns>Media color constructed from the Rgba.</returns>
        public static Color ConverTo(Rgba rgba)
        {
            // Convert.ToByte rounds A to the nearest whole number, with halves going to the even
            // value, and throws OverflowException outside 0 to 255.
            return Color.FromArgb(System.Convert.ToByte(rgba.A), rgba.R, rgba.G, rgba.B);
        }

        /// <summary>
        /// Convert the media color to the Rgba type.
        /// </summary>
        /// <param name="color">Convert media color to Rgba.</param>
        /// <returns>Rgba constructed from the media color.</returns>
        public static Rgba ConvertFrom(Color color)
        {
            // The byte alpha of the media color goes through the Rgba opacity range check, which
            // throws when it is outside the limits.
            return new Rgba(color.R, color.G, color.B, color.A);
        }
    }
}
