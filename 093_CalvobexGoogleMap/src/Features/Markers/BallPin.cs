using Calvobex.GoogleMap.DisplaySettings;
using Calvobex.GoogleMap.DisplaySettings.Markers;

namespace Calvobex.GoogleMap.Features.Markers
{
    /// <summary>
    /// Represents BallPin type of marker
    /// </summary>
    public class BallPin : TextMarker
    {
        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="lat">Latitude.</param>
        /// <param name="lng">Longitude.</param>
        /// <param name="description">Description which might be shown in info window. Set to null/empty to hide it.</param>
        /// <param name="text">Tooltip text. Can be set to null and it will result in empty tooltip.</param>
        public BallPin(double lat, double lng, string description, string text) : base(EFeatureType.BallPin, lat, lng, description, text)
        {
        }

        /// <summary>
        /// Returns display settings object that belongs to this marker. May return null if there are no display customization.
        /// </summary>
        public BallPinDisplaySettings GetDisplaySettings(EFeatureDisplayMode displayMode)
        {
            // The "as" cast yields null both when no settings exist for the mode and when the
            // stored settings are of another type than BallPinDisplaySettings, so callers must
            // check for null before use.
            return GetFeatureDisplaySettings(displayMode) as BallPinDisplaySettings;
        }
    }
}
