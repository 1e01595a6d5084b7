/*
 * Holds stroke and fill settings for a polygon: two colors, two opacities and a stroke weight. The
 * constructor seeds defaults from the base's opacity and weight constants, and CopyFrom copies all
 * five values between polygon settings. Equals and GetHashCode compare and mix the same five
 * fields after the base result, while ToString lists only these five fields without the base text.
 */
using System;

namespace Calvobex.GoogleMap.DisplaySettings
{
    public class PolygonDisplaySettings : FeatureDisplaySettings
    {
        CalvobexData.CalvobexColor strokeColor;
        CalvobexData.CalvobexColor fillColor;
        double strokeOpacity;
        int strokeWeight;
        double fillOpacity;

        public CalvobexData.CalvobexColor StrokeColor { get => strokeColor; set => strokeColor = value; }

        public double StrokeOpacity { get => strokeOpacity; set => strokeOpacity = value; }

        public int StrokeWeight { get => strokeWeight; set => strokeWeight = value; }

        public CalvobexData.CalvobexColor FillColor { get => fillColor; set => fillColor = value; }

        public double FillOpacity { get => fillOpacity; set => fillOpacity = value; }

        /// <summary>
        /// Fill and stroke both default to red, with the stroke at OpacityMax and the fill at
        /// OpacityDefault.
        /// </summary>
        public PolygonDisplaySettings() : base(Features.EFeatureType.Polygon)
        {
            StrokeColor = CalvobexData.CalvobexColor.Red;
            FillOpacity = OpacityDefault;
            StrokeOpacity = OpacityMax;
            StrokeWeight = StrokeWeightDefault;
            FillColor = CalvobexData.CalvobexColor.Red;
        }

        /// <summary>
        /// Copies only the five polygon fields and returns true. Any other type returns false and
        /// changes nothing.
        /// </summary>
        public override bool CopyFrom(FeatureDisplaySettings displaySettings)
        {
            if (displaySettings is PolygonDisplaySettings ds)
            {
                StrokeColor = ds.StrokeColor;
                FillColor = ds.FillColor;
                StrokeOpacity = ds.StrokeOpacity;
                FillOpacity = ds.FillOpacity;
                StrokeWeight = ds.StrokeWeight;
                return true;
            }
            return false;
        }

        public override bool Equals(object obj)
        {
            if (obj == this) return true;
            // A null or non-polygon argument fails the pattern test and returns false.
            if (!(obj is PolygonDisplaySettings other)) return false;

            return base.Equals(other) &&
                StrokeColor == other.StrokeColor &&
                StrokeOpacity == other.StrokeOpacity &&
                StrokeWeight == other.StrokeWeight &&
                FillColor == other.FillColor &&
                FillOpacity == other.FillOpacity;
        }

        public override int GetHashCode()
        {
            unchecked
            {
                var hash = base.GetHashCode();
                hash = hash * 31 + StrokeColor.GetHashCode();
                hash = hash * 31 + StrokeOpacity.GetHashCode();
                // The int is added as is, since its own hash equals its value. With a running hash
                // of 10 and a weight of 2, this gives 10*31+2 = 312.
                hash = hash * 31 + StrokeWeight;
                hash = hash * 31 + FillColor.GetHashCode();
                hash = hash * 31 + FillOpacity.GetHashCode();
                return hash;
            }
        }

        public override string ToString() => $@"StrokeColor: {StrokeColor}, StrokeOpacity: {StrokeOpacity}, StrokeWeight: {StrokeWeight}, FillColor: {FillColor}, FillOpacity: {FillOpacity}";
    }
}
