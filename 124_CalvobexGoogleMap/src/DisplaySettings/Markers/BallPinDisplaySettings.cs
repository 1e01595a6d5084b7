/*
 * Display settings for the ball pin marker: BallPin feature type with a yellow fill. Every field,
 * CopyFrom step, equality and hash comes from DrawableMarkerDisplaySettings.
 */
using Calvobex.GoogleMap.Features;
using Calvobex.GoogleMap.CalvobexData;

namespace Calvobex.GoogleMap.DisplaySettings.Markers
{
    public class BallPinDisplaySettings : DrawableMarkerDisplaySettings
    {
        private static readonly CalvobexPoint[] OuterRingsList = { new CalvobexPoint(20 / 2, 21 / 2) };

        internal static CalvobexPoint GetAnchor(EMarkerSize size)
        {
            return new CalvobexPoint(19 / 2, 30 / 2);
        }

        public BallPinDisplaySettings()
            : base(EFeatureType.BallPin, CalvobexColor.Yellow)
        {
        }


        public override bool CopyFrom(FeatureDisplaySettings obj)
        {
            if (!base.CopyFrom(obj)) return false;
            return true;
        }

    }
}
