/*
 * Adds a marker-size property to the marker display settings class, and a constructor that passes
 * the feature type and fill color unchanged to the rectangle base.
 */
using Calvobex.GoogleMap.Features;

namespace Calvobex.GoogleMap.DisplaySettings.Markers
{
    /// <summary>
    /// This class defines basic display settings for 'marker'.
    /// </summary>
    public partial class MarkerDisplaySettings : RectangleDisplaySettings
    {
        #region public Properties

        /// <summary>
        /// Stored exactly as given, with no range check.
        /// </summary>
        public MarkerSizeOption MarkerSize 
        { 
            get => _MarkerSize;
            set => _MarkerSize = value;
        }

        #endregion public Properties

        #region public Constructors

        public MarkerDisplaySettings(FeatureTypeOption featureType, CalvobexColor fillColor):
            base(featureType, fillColor)
		{

        }
        #endregion public Constructors
    }
}
