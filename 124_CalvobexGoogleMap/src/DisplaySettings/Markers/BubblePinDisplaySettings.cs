/*
 * Display settings for the bubble pin marker, which adds an inner circle fill colour to the
 * drawable marker fields. The defaults are a purple fill and a light grey circle. CopyFrom, Equals
 * and GetHashCode all take the circle colour into account. The hash names cached icon files, so
 * the circle colour feeds the file name too.
 */
using Calvobex.GoogleMap.Features;
using Calvobex.GoogleMap.CalvobexData;

namespace Calvobex.GoogleMap.DisplaySettings.Markers
{
    public class BubblePinDisplaySettings : DrawableMarkerDisplaySettings
    {
        private static readonly CalvobexPoint[] OuterRingsList = { new CalvobexPoint(20 / 2, 21 / 2) };
        private CalvobexColor circleFillColor;
        public CalvobexColor CircleFillColor
        {
            get
            {
                return circleFillColor;
            }
            set
            {
                circleFillColor = value;
            }
        }

        internal static CalvobexPoint GetAnchor(EMarkerSize size)
        {
            return new CalvobexPoint(5, 28);
        }

        public BubblePinDisplaySettings()
            : base(EFeatureType.BubblePin, CalvobexColor.Purple)
        {
            CircleFillColor = CalvobexColor.LightGray;
        }


        public override bool CopyFrom(FeatureDisplaySettings obj)
        {
            if (!base.CopyFrom(obj)) return false;

            // If obj passes the base checks but is not a BubblePinDisplaySettings, this direct
            // cast throws InvalidCastException.
            var bubbleObj = (BubblePinDisplaySettings)obj;

            CircleFillColor = bubbleObj.CircleFillColor;
            return true;
        }

        public override bool Equals(object obj)
        {
            if (!(obj is BubblePinDisplaySettings ds)) 
                return false;

            // Compares the listed fields directly instead of calling base.Equals, so whatever
            // FeatureDisplaySettings.Equals checks is not consulted here. The hash still starts
            // from base.GetHashCode.
            return Size == ds.Size 
                && BorderColor == ds.BorderColor
                && FillColor == ds.FillColor 
                && TextPosition == ds.TextPosition 
                && TextColor == ds.TextColor
                && CircleFillColor == ds.CircleFillColor 
                && TextFontFamily == ds.TextFontFamily 
                && TextFontSize == ds.TextFontSize 
                && TextFontStyle == ds.TextFontStyle;
        }

        public override int GetHashCode()
        {
            return base.GetHashCode() ^ circleFillColor.GetHashCode();
        }

        public override string ToString()
        {
            return "BubblePinDisplaySettings";
        }
    }
}
