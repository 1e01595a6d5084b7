/*
 * Holds an SVG pin's settings as a single markup string. It derives straight from the feature
 * settings rather than the marker settings, so it has no fill color, and copying, equality and
 * hashing cover only that string on top of the base.
 */
using System;
using Calvobex.GoogleMap.CalvobexData;

namespace Calvobex.GoogleMap.DisplaySettings.AdvancedMarkers
{
    public class SvgPinDisplaySettings : FeatureDisplaySettings
    {
        string svgText;

        public string SvgText { get => svgText; set => svgText = value; }

        /// <summary>
        /// The internal constructor starts with an empty string, while the public one stores the
        /// given text as is, including null.
        /// </summary>
        internal SvgPinDisplaySettings() : base(Features.EFeatureType.SvgPin) => SvgText = string.Empty;

        public SvgPinDisplaySettings(string svgText) : base(Features.EFeatureType.SvgPin) => SvgText = svgText;

        public override bool CopyFrom(FeatureDisplaySettings displaySettings)
        {
            if (displaySettings is SvgPinDisplaySettings ds)
            {
                SvgText = ds.SvgText;
                return true;
            }
            return false;
        }

        public override bool Equals(object obj)
        {
            if (obj == this) return true;
            if (!(obj is SvgPinDisplaySettings other)) return false;

            return base.Equals(other) &&
                SvgText == other.SvgText;
        }

        public override int GetHashCode()
        {
            unchecked
            {
                return base.GetHashCode() * 31 + (SvgText?.GetHashCode() ?? 0);
            }
        }

        /// <summary>
        /// A null SvgText shows as nothing after the label, because string concatenation treats
        /// null as empty.
        /// </summary>
        public override string ToString() => base.ToString() + ", SvgText: " + SvgText;
    }
}
