using Calvobex.GoogleMap.DisplaySettings;
using Calvobex.GoogleMap.DisplaySettings.Markers;

namespace Calvobex.GoogleMap.Features.Markers
{
    /// <summary>
    /// Represents Icon type of marker
    /// </summary>
    public class Icon : TextMarker
    {
        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="lat">Latitude.</param>
        /// <param name="lng">Longitude.</param>
        /// <param name="description">Description which might be shown in info window. Set to null/empty to hide it.</param>
        /// <param name="text">Tooltip text. Can be set to null and it will result in empty tooltip.</param>
        public Icon(double lat, double lng, string description, string text) : base(EFeatureType.Icon, lat, lng, description, text)
        {
        }

        /// <summary>
        /// Returns display settings object that belongs to this marker. May return null if there are no display customization.
        /// </summary>
        public IconDisplaySettings GetDisplaySettings(EFeatureDisplayMode displayMode)
        {
            // A null result means either no settings for this mode or settings of a type other
            // than IconDisplaySettings; the "as" cast hides which case occurred, so callers must
            // check.
            return GetFeatureDisplaySettings(displayMode) as IconDisplaySettings;
        }
    }
}
