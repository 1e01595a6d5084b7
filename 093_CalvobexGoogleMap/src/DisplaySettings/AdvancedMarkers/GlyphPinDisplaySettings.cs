/*
 * Holds the settings for a pin drawn with a glyph: border color, glyph path and scale, together
 * with the marker settings of the base. The constructor sets defaults with an empty glyph path,
 * and CopyFrom moves values between two instances of this type. Equals and GetHashCode cover the
 * same fields, so equal instances hash alike.
 */
using System;
using Calvobex.GoogleMap.DisplaySettings.Markers;

namespace Calvobex.GoogleMap.DisplaySettings.AdvancedMarkers
{
    public class GlyphPinDisplaySettings : MarkerDisplaySettings
    {
        CalvobexData.CalvobexColor borderColor;
        string glyphPath;
        double scale;

        public CalvobexData.CalvobexColor BorderColor { get => borderColor; set => borderColor = value; }

        public string GlyphPath { get => glyphPath; set => glyphPath = value; }

        public double Scale { get => scale; set => scale = value; }

        public GlyphPinDisplaySettings() : base(Features.EFeatureType.GlyphPin, CalvobexData.CalvobexColor.Orange)
        {
            Scale = ojgss.clptv(8);
            GlyphPath = string.Empty;
            BorderColor = CalvobexData.CalvobexColor.Brown;
        }

        public override bool CopyFrom(FeatureDisplaySettings displaySettings)
        {
            // Returns false and leaves this instance untouched when the source is another settings
            // type.
            if (displaySettings is GlyphPinDisplaySettings ds)
            {
                FillColor = ds.FillColor;
                BorderColor = ds.BorderColor;
                GlyphPath = ds.GlyphPath;
                Scale = ds.Scale;
                return true;
            }
            return false;
        }

        public override bool Equals(object obj)
        {
            if (obj == this) return true;
            if (!(obj is GlyphPinDisplaySettings other)) return false;

            // GlyphPath is compared with string equality, so two null paths are equal while null
            // and empty differ.
            return base.Equals(other) &&
                BorderColor == other.BorderColor &&
                GlyphPath == other.GlyphPath &&
                Scale == other.Scale;
        }

        public override int GetHashCode()
        {
            unchecked
            {
                var hash = base.GetHashCode();
                hash = hash * 31 + BorderColor.GetHashCode();
                // A null GlyphPath contributes 0, so hashing never throws on a null path.
                hash = hash * 31 + (GlyphPath?.GetHashCode() ?? 0);
                hash = hash * 31 + Scale.GetHashCode();
                return hash;
            }
        }

        public override string ToString() => $@"{base.ToString()}
BorderColor: {BorderColor}, GlyphPath: {GlyphPath}, Scale: {Scale}";
    }
}
