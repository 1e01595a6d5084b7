/*
 * Holds the stroke and fill look of a circle feature, on top of the shared settings that
 * FeatureDisplaySettings gets with the FtCircle type. A new instance starts with orange stroke and
 * fill, the default stroke weight, a fully opaque stroke and the default fill opacity. CopyFrom,
 * Equals and ToString each run the base version first and then handle the five circle fields.
 */
using System;
using Calvobex.GoogleMap.Features;
using Calvobex.GoogleMap.CalvobexData;

namespace Calvobex.GoogleMap.DisplaySettings
{
    public class CircleDisplaySettings : FeatureDisplaySettings
    {
        #region Stroke Color
        private double _strokeOpacity;
        private int _strokeWeight;
        private CalvobexColor _strokeColor;
        #endregion

        #region Fill Color
        private double _fillOpacity;
        private CalvobexColor _fillColor;
        #endregion

        public CalvobexColor StrokeColor
        {
            get => _strokeColor;
            set { _strokeColor = value; }
        }

        public double StrokeOpacity
        {
            get => _strokeOpacity;
            set
            {
                _strokeOpacity = value;
            }
        }

        public int StrokeWeight
        {
            get => _strokeWeight;
            set { _strokeWeight = value; }
        }

        public CalvobexColor FillColor
        {
            get => _fillColor;
            set { _fillColor = value; }
        }
        public double FillOpacity
        {
            get => _fillOpacity;
            set { _fillOpacity = value; }
        }

        public CircleDisplaySettings() : base(EFeatureType.FtCircle)
        {
            _strokeColor = CalvobexColor.Orange;
            _strokeWeight = StrokeWeightDefault;
            _fillColor = CalvobexColor.Orange;

            _strokeOpacity = OpacityMax;
            _fillOpacity = OpacityDefault;
        }

        /// <summary>
        /// Base fields are copied before the type check. A source that is not a
        /// CircleDisplaySettings still has its base values applied here, even though false is
        /// returned.
        /// </summary>
        public override bool CopyFrom(FeatureDisplaySettings displaySettings)
        {
            if (base.CopyFrom(displaySettings) != true)
                return false;

            if (displaySettings is CircleDisplaySettings circleDisplaySettings)
            {
                _strokeColor = circleDisplaySettings.StrokeColor;
                _strokeOpacity = circleDisplaySettings.StrokeOpacity;
                _strokeWeight = circleDisplaySettings.StrokeWeight;

                _fillColor = circleDisplaySettings.FillColor;
                _fillOpacity = circleDisplaySettings.FillOpacity;
            }
            else 
                return false;

            return true;
        }

        /// <summary>
        /// Opacities are compared with exact double equality, so 0.5 and a computed 0.49999999
        /// count as different settings.
        /// </summary>
        public override bool Equals(object obj)
        {
            if (base.Equals(obj) != true)
                return false;

            if (obj is CircleDisplaySettings circleDisplaySettings && StrokeWeight == circleDisplaySettings.StrokeWeight && StrokeOpacity == circleDisplaySettings.StrokeOpacity
                 && FillOpacity == circleDisplaySettings.FillOpacity && StrokeColor.Equals(circleDisplaySettings.StrokeColor) && FillColor.Equals(circleDisplaySettings.FillColor))
                return true;

            return false;
        }

        /// <summary>
        /// Only the fill color feeds the hash. This still agrees with Equals, because two equal
        /// settings must have equal fill colors.
        /// </summary>
        public override int GetHashCode()
        {
            return FillColor.GetHashCode();
        }

        /// <summary>
        /// Builds the base text followed by the stroke color name, stroke opacity, stroke weight,
        /// fill color and fill opacity, separated by single spaces. Numbers use the current
        /// culture's format.
        /// </summary>
        public override string ToString()
        {
            string result = string.Format("{0} {1} {2} {3} {4} {5}", base.ToString(), StrokeColor.ToNameString(), StrokeOpacity.ToString(), StrokeWeight.ToString(),
                 FillColor.ToString(), FillOpacity.ToString());

            return result;
        }
    }
}
