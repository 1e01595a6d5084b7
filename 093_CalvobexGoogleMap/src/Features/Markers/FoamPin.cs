using Calvobex.GoogleMap.DisplaySettings;
using Calvobex.GoogleMap.DisplaySettings.Markers;

namespace Calvobex.GoogleMap.Features.Markers
{
    /// <summary>
    /// Represents FoamPin type of marker
    /// </summary>
    public class FoamPin : TextMarker
    {
        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="lat">Latitude.</param>
        /// <param name="lng">Longitude.</param>
        /// <param name="description">Description which might be shown in info window. Set to null/empty to hide it.</param>
        /// <param name="text">Tooltip text. Can be set to null and it will result in empty tooltip.</param>
        public FoamPin(double lat, double lng, string description, string text) : base(EFeatureType.FoamPin, lat, lng, description, text)
        {
        }

        /// <summary>
        /// Returns display settings object that belongs to this marker. May return null if there are no display customization.
        /// </summary>
        public FoamPinDisplaySettings GetDisplaySettings(EFeatureDisplayMode displayMode)
        {
            // The cast returns null rather than throwing when the stored settings for this mode
            // are missing or are not FoamPinDisplaySettings, so every caller has to handle a null
            // result.
            return GetFeatureDisplaySettings(displayMode) as FoamPinDisplaySettings;
        }
    }
}
