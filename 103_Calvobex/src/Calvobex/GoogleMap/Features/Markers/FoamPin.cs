using System;
using Calvobex.GoogleMap.DisplaySettings;
using Calvobex.GoogleMap.DisplaySettings.Markers;

namespace Calvobex.GoogleMap.Features.Markers
{
	/// <summary>
	/// A foam pin is a marker with a foam pointed leg and a text that is displays.
	/// <para>The description of the marker is displayed in the infowindow that opens when the marker is hit.</para>
	/// </summary>
	public class FoamPin : TextMarker
	{
        #region Constructors

        #region Public

        public FoamPin (Double lat, Double lng, String description, String text)
			: base (FeatureTypeOption.FoamPin, lat, lng, description, text)
		{
		}

        #endregion

        #endregion
        #region Methods

        #region Public

        #region Settings

        public FoamPinDisplaySettings GetDisplaySettings (DisplayModeOption displayMode)
		{
			return base.GetDisplaySettingsFor (displayMode) as FoamPinDisplaySettings;
		}

        #endregion

        #endregion

        #endregion
    }
}
