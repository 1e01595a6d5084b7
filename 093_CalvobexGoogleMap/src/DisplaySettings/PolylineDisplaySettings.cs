/*
 * Holds the stroke color, opacity, weight and line style for a polyline. Each new instance gets
 * its own geodesic LineStyle, but CopyFrom assigns the source's Style reference. After a copy both
 * settings share one style object, so changing its Type through either one affects both. Equality
 * and hashing cover the four fields after the base result.
 */
using System;
using Calvobex.GoogleMap.DisplaySettings.Styles;

namespace Calvobex.GoogleMap.DisplaySettings
{
    public class PolylineDisplaySettings : FeatureDisplaySettings
    {
        CalvobexData.CalvobexColor strokeColor;
        double strokeOpacity;
        int strokeWeight;
        IStyle style;

        public CalvobexData.CalvobexColor StrokeColor { get => strokeColor; set => strokeColor = value; }

        public double StrokeOpacity { get => strokeOpacity; set => strokeOpacity = value; }

        public int StrokeWeight { get => strokeWeight; set => strokeWeight = value; }

        public IStyle Style { get => style; set => style = value; }

        public PolylineDisplaySettings() : base(Features.EFeatureType.Polyline)
        {
            StrokeColor = CalvobexData.CalvobexColor.Red;
            StrokeOpacity = OpacityMax;
            StrokeWeight = StrokeWeightDefault;
            Style = new LineStyle(ELineStyleType.Geodesic);
        }

        public override bool CopyFrom(FeatureDisplaySettings displaySettings)
        {
            if (displaySettings is PolylineDisplaySettings ds)
            {
                StrokeColor = ds.StrokeColor;
                StrokeOpacity = ds.StrokeOpacity;
                StrokeWeight = ds.StrokeWeight;
                Style = ds.Style;
                // Once the polyline fields are copied, the base copy runs and its result becomes
                // the return value.
                return base.CopyFrom(displaySettings);
            }
            return false;
        }

        public override bool Equals(object obj)
        {
            if (ReferenceEquals(obj, this)) return true;

            if (!(obj is PolylineDisplaySettings other)) return false;

            return base.Equals(other) &&
                StrokeColor == other.StrokeColor &&
                StrokeOpacity == other.StrokeOpacity &&
                StrokeWeight == other.StrokeWeight &&
                Equals(Style, other.Style);
        }

        public override int GetHashCode()
        {
            unchecked
            {
                var hash = base.GetHashCode();
                hash = hash * 31 + StrokeColor.GetHashCode();
                hash = hash * 31 + StrokeOpacity.GetHashCode();
                hash = hash * 31 + StrokeWeight;
                // A null Style adds 0 rather than throwing.
                hash = hash * 31 + (Style?.GetHashCode() ?? 0);
                return hash;
            }
        }

        public override string ToString() => $@"StrokeColor: {StrokeColor}, StrokeOpacity: {StrokeOpacity}, StrokeWeight: {StrokeWeight}, Style: {Style}";
    }
}
