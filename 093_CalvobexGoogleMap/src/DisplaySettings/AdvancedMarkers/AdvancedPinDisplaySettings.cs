/*
 * Holds the appearance options for an advanced map pin: border color, glyph visibility and color,
 * and scale, on top of the marker settings of its base. The constructor seeds defaults, and
 * CopyFrom transfers values from another instance of the same type. Equals, GetHashCode and
 * ToString each start from the base result and then add the four fields, so all three must be
 * updated together when a field is added.
 */
using System;
using Calvobex.GoogleMap.DisplaySettings.Markers;

namespace Calvobex.GoogleMap.DisplaySettings.AdvancedMarkers
{
    public class AdvancedPinDisplaySettings : MarkerDisplaySettings
    {
        CalvobexData.CalvobexColor borderColor;
        bool showGlyph;
        CalvobexData.CalvobexColor glyphColor;
        double scale;

        public CalvobexData.CalvobexColor BorderColor { get => borderColor; set => borderColor = value; }

        public bool ShowGlyph { get => showGlyph; set => showGlyph = value; }

        public CalvobexData.CalvobexColor GlyphColor { get => glyphColor; set => glyphColor = value; }

        public double Scale { get => scale; set => scale = value; }

        public AdvancedPinDisplaySettings() : base(Features.EFeatureType.AdvancedPin, CalvobexData.CalvobexColor.OrangeRed)
        {
            BorderColor = CalvobexData.CalvobexColor.Red;
            GlyphColor = CalvobexData.CalvobexColor.DarkRed;
            // Scale and ShowGlyph take their defaults from ojgss, and ShowGlyph is true for any
            // nonzero result of clpts(2).
            Scale = ojgss.clptv(8);
            ShowGlyph = ojgss.clpts(2) != 0;
        }

        /// <summary>
        /// Copies FillColor and the four pin fields, then returns true. For any other settings type
        /// nothing changes and false is returned.
        /// </summary>
        public override bool CopyFrom(FeatureDisplaySettings displaySettings)
        {
            if (displaySettings is AdvancedPinDisplaySettings ds)
            {
                FillColor = ds.FillColor;
                BorderColor = ds.BorderColor;
                ShowGlyph = ds.ShowGlyph;
                GlyphColor = ds.GlyphColor;
                Scale = ds.Scale;
                return true;
            }
            return false;
        }

        public override bool Equals(object obj)
        {
            if (obj == this) return true;
            if (!(obj is AdvancedPinDisplaySettings other)) return false;

            return base.Equals(other) &&
                BorderColor == other.BorderColor &&
                ShowGlyph == other.ShowGlyph &&
                GlyphColor == other.GlyphColor &&
                Scale == other.Scale;
        }

        public override int GetHashCode()
        {
            // Unchecked lets the multiply-and-add wrap on overflow instead of throwing. For
            // example, a base hash of 7 and a BorderColor hash of 3 give 7*31+3 = 220 before the
            // next field is added.
            unchecked
            {
                var hash = base.GetHashCode();
                hash = hash * 31 + BorderColor.GetHashCode();
                hash = hash * 31 + ShowGlyph.GetHashCode();
                hash = hash * 31 + GlyphColor.GetHashCode();
                hash = hash * 31 + Scale.GetHashCode();
                return hash;
            }
        }

        public override string ToString() => $@"{base.ToString()}
BorderColor: {BorderColor}, ShowGlyph: {ShowGlyph}, GlyphColor: {GlyphColor}, Scale: {Scale}";
    }
}
