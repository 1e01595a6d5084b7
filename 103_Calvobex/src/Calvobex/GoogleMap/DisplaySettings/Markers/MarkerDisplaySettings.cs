/*
 * Base settings for markers that add a fill colour to the shared display settings. The fill colour
 * is carried through copying, mixed into the hash, and used in a short text description built from
 * feature type and fill.
 */
using System;
using System.Linq;
using System.Text;

namespace Calvobex.GoogleMap.DisplaySettings.Markers
{
    public abstract class MarkerDisplaySettings : DisplaySettings
    {
        protected MarkerDisplaySettings(Features.FeatureTypeOption featureType,CalvobexColor fillColor) : base(featureType)
        {
            FillColor = fillColor;
        }
        
        public CalvobexColor FillColor { get; set; }

        public override bool CopyFrom(DisplaySettings displaySettings)
        {
            // A source that is not a marker returns false before any base field is copied.
            var p = displaySettings as MarkerDisplaySettings;
            if (p == null) return false;

            if (!base.CopyFrom(displaySettings)) return false;

            FillColor = p.FillColor;

            return true;
        }

        public override int GetHashCode()
        {
            var result = base.GetHashCode() ^ FillColor.GetHashCode();
            return result;
        }

        internal virtual String DescribeSettings()
        {
            StringBuilder result = new StringBuilder();
            // The feature type number comes first as text, directly followed by "Fl=" and the fill
            // colour's map string, with no separator.
            result.Append(ValueFormatting.ToText((int)FeatureType));

            result.Append("Fl=");
            result.Append(this.FillColor.ToMapString());
            return result.ToString();
        }

    }
}
