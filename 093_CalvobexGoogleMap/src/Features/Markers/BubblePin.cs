using Calvobex.GoogleMap.DisplaySettings;
using Calvobex.GoogleMap.DisplaySettings.Markers;

namespace Calvobex.GoogleMap.Features.Markers
{
    /// <summary>
    /// Represents BubblePin type of marker
    /// </summary>
    public class BubblePin : TextMarker
    {
        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="lat">Latitude.</param>
        /// <param name="lng">Longitude.</param>
        /// <param name="description">Description which might be shown in info window. Set to null/empty to hide it.</param>
        /// <param name="text">Text to be written inside bubble. For better look please try to keep it under 4 characters (like "*" or "A2").</param>
        public BubblePin(double lat, double lng, string description, string text) : base(EFeatureType.BubblePin, lat, lng, description, text)
        {
        }

        /// <summary>
        /// Returns display settings object that belongs to this marker. May return null if there are no display customization.
        /// </summary>
        public BubblePinDisplaySettings GetDisplaySettings(EFeatureDisplayMode displayMode)
        {
            // Null comes back when no settings exist for this mode or when the stored object is
            // not a BubblePinDisplaySettings; the cast never throws, so a mismatch shows up only
            // as null here.
            return GetFeatureDisplaySettings(displayMode) as BubblePinDisplaySettings;
        }
    }
}
