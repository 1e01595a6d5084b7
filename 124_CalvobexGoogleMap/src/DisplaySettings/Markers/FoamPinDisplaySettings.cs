/*
 * Display settings for the foam pin marker: it registers under the FillPin feature type with a red
 * fill. Every field, CopyFrom step, equality and hash comes from DrawableMarkerDisplaySettings.
 */
using Calvobex.GoogleMap.Features;
using Calvobex.GoogleMap.CalvobexData;

namespace Calvobex.GoogleMap.DisplaySettings.Markers
{
    public class FoamPinDisplaySettings : DrawableMarkerDisplaySettings
    {
        private static readonly CalvobexPoint[] OuterRingsList = { new CalvobexPoint(20 / 2, 21 / 2) };

        internal static CalvobexPoint GetAnchor(EMarkerSize size)
        {
            return new CalvobexPoint(19 / 2, 30 / 2);
        }

        public FoamPinDisplaySettings()
            : base(EFeatureType.FillPin, CalvobexColor.Red)
        {
        }


        public override bool CopyFrom(FeatureDisplaySettings obj)
        {
            if (!base.CopyFrom(obj)) return false;
            return true;
        }
    }
}
