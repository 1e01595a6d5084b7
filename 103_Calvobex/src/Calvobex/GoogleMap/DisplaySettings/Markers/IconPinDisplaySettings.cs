/*
 * Holds pin marker settings with defaults of purple fill, pin style M1 and a yellow star fill, and
 * extends the base copy so that pin style and star colour are copied along with the marker fields.
 */
using Calvobex.GoogleMap.Features.Markers;

namespace Calvobex.GoogleMap.DisplaySettings.Markers
{
    public class IconPinDisplaySettings : MarkerDisplaySettings
    {
        public IconPinDisplaySettings() : base(Features.FeatureTypeOption.Pin, CalvobexColor.Purple)
        {
            PinStyle = PinStyleOption.M1;
            StarFillColor = CalvobexColor.Yellow;
        }

        public PinStyleOption PinStyle { get; set; }

        public CalvobexColor StarFillColor { get; set; }

        public override bool CopyFrom(DisplaySettings displaySettings)
        {
            // A source that is not a pin returns false before the base copy runs, so this object
            // stays unchanged.
            if (!(displaySettings is IconPinDisplaySettings other)) return false;
            if (!base.CopyFrom(displaySettings)) return false;

            this.PinStyle = other.PinStyle;
            this.StarFillColor = other.StarFillColor;

            return true;
        }
    }
}
