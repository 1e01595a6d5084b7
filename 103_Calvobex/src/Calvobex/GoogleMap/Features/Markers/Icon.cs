/*
 * Icon is a marker that carries a text string along with its position and description. The
 * constructor passes FeatureTypeOption.Icon to Marker and sends the text through the Text setter
 * so that it is normalized. Display settings come from the inherited GetDisplaySettingsFor, cast
 * to IconDisplaySettings.
 */
using Calvobex.GoogleMap.DisplaySettings;
using Calvobex.GoogleMap.DisplaySettings.Markers;
using Calvobex.GoogleMap.Features.FeatureLayers;

namespace Calvobex.GoogleMap.Features.Markers
{
    /// <summary>
    /// Represents an <see cref="Icon"/> <see cref="PortableFeature"/>
    /// </summary>
    public class Icon : Marker
    {
        public Icon(double lat, double lng, string text, string description)
            : base(FeatureTypeOption.Icon, lat, lng, description)
        {
            Text = text;
        }

        private string _text;

        public string Text
        {
            get
            {
                return _text;
            }
            set
            {
                // Null and empty input both become "", so Text is never null after construction
                // and GetHashCode can call Text.GetHashCode directly.
                _text = string.IsNullOrEmpty(value) ? "" : value;
            }
        }

        public IconDisplaySettings GetDisplaySettings(DisplayModeOption displayMode)
        {
            // The as cast gives null instead of throwing when the settings found for this mode are
            // not IconDisplaySettings.
            IconDisplaySettings settings = GetDisplaySettingsFor(displayMode) as IconDisplaySettings;
            return settings;
        }

        public override int GetHashCode()
        {
            int hashCode = base.GetHashCode() ^ Text.GetHashCode();
            return hashCode;
        }
    }
}
