/*
 * Holds stroke and fill settings for a rectangle, with the same five fields as the polygon
 * settings but its own defaults. The constructor uses light cyan for both colors, OpacityMax for
 * the stroke and ojgss.clptv(6) for the fill opacity. CopyFrom, Equals and GetHashCode cover all
 * five fields, and ToString prints them without the base text.
 */
using Calvobex.GoogleMap.CalvobexData;

namespace Calvobex.GoogleMap.DisplaySettings
{
    public class RectangleDisplaySettings : FeatureDisplaySettings
    {
        CalvobexColor strokeColor;
        CalvobexColor fillColor;
        double strokeOpacity;
        int strokeWeight;
        double fillOpacity;

        public CalvobexColor StrokeColor { get => strokeColor; set => strokeColor = value; }

        public double StrokeOpacity { get => strokeOpacity; set => strokeOpacity = value; }

        public int StrokeWeight { get => strokeWeight; set => strokeWeight = value; }

        public CalvobexColor FillColor { get => fillColor; set => fillColor = value; }

        public double FillOpacity { get => fillOpacity; set => fillOpacity = value; }

        public RectangleDisplaySettings() : base(Features.EFeatureType.Rectangle)
        {
            StrokeColor = CalvobexColor.LightCyan;
            FillOpacity = ojgss.clptv(6);
            FillColor = CalvobexColor.LightCyan;
            StrokeOpacity = OpacityMax;
            StrokeWeight = StrokeWeightDefault;
        }

        /// <summary>
        /// Accepts only rectangle settings. For those it copies the five fields and returns true;
        /// otherwise it returns false and leaves this object unchanged.
        /// </summary>
        public override bool CopyFrom(FeatureDisplaySettings displaySettings)
        {
            if (displaySettings is RectangleDisplaySettings ds)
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
            // The reference check returns true before any field test, so an instance equals itself
            // even when an opacity is NaN, which would otherwise fail the double comparison.
            if (ReferenceEquals(obj, this)) return true;

            if (!(obj is RectangleDisplaySettings other)) return false;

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
                // Each field is folded in as hash*31 plus its own hash in a fixed order, so the
                // same values always give the same result. Unchecked makes overflow wrap instead
                // of throwing.
                var hash = base.GetHashCode();
                hash = hash * 31 + StrokeColor.GetHashCode();
                hash = hash * 31 + StrokeOpacity.GetHashCode();
                hash = hash * 31 + StrokeWeight;
                hash = hash * 31 + FillColor.GetHashCode();
                hash = hash * 31 + FillOpacity.GetHashCode();
                return hash;
            }
        }

        public override string ToString() => $@"StrokeColor: {StrokeColor}, StrokeOpacity: {StrokeOpacity}, StrokeWeight: {StrokeWeight}, FillColor: {FillColor}, FillOpacity: {FillOpacity}";
    }
}
