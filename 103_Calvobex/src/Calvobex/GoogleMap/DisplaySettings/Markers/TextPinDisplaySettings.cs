/*
 * Holds the display settings for text pins drawn on point features, green by default. The setters
 * for scale, rotation and font size accept only values inside fixed ranges. Any other value falls
 * back to a fixed default rather than to the nearest bound. CopyFrom and GetHashCode extend the
 * marker base by adding these four values.
 */
using Calvobex.GoogleMap.Features;

namespace Calvobex.GoogleMap.DisplaySettings.Markers
{
	public class TextPinDisplaySettings : MarkerDisplaySettings
	{
        private double _ScaleFactor;
        private int _RotationDegree;
        private int _FontSize;

        #region public properties

        public double ScaleFactor
        {
            get => _ScaleFactor;
			// A value of 25 lies outside 0.2 to 20, so the scale becomes 0.5, not 20.
			set => _ScaleFactor = value is >= .2 and <= 20 ? value : .5;
        }

		public int RotationDegree
        {
			get => _RotationDegree;
            set => _RotationDegree = value is >= 0 and <= 360 ? value : 0;
        }

		public int FontSize
        {
			get => _FontSize;
			set => _FontSize = value is >= 4 and <= 36 ? value : 10;
        }

		public bool FontBold { get; set; }

        #endregion public properties

        #region public constructor

        public TextPinDisplaySettings()
			: base(FeatureTypeOption.eFeature_Point, CalvobexColor.Green)
		{
            RotationDegree = 0;
            FontBold = false;
            ScaleFactor = .5;
            FontSize = 20;
        }

        #endregion public constructor

        #region public members

        public override bool CopyFrom(DisplaySettings displaySettings)
        {
            if (!(displaySettings is TextPinDisplaySettings settings))
            {
                return false;
            }

            // Runs only after the type check, so a failed base copy returns false before any pin
            // value is overwritten.
            if (!base.CopyFrom(displaySettings))
            {
                return false;
            }

            ScaleFactor = settings.ScaleFactor;
            FontSize = settings.FontSize;
            FontBold = settings.FontBold;
            RotationDegree = settings.RotationDegree;

            return true;
        }

        public override int GetHashCode()
			=> base.GetHashCode()
			^ ScaleFactor.GetHashCode()
            ^ RotationDegree.GetHashCode()
			^ FontSize.GetHashCode()
			^ FontBold.GetHashCode();

        #endregion public members
    }
}
