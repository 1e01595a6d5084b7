using System;
using Calvobex.GoogleMap.DisplaySettings;
using Calvobex.GoogleMap.DisplaySettings.Markers;

namespace Calvobex.GoogleMap.Features.Markers
{
	/// <summary>
	/// A bubble pin is a marker with a bubbled leg and a text that it displays.
	/// <para>The description of the marker is displayed in the infowindow that opens when the marker is hit.</para>
	/// </summary>
	public class BubblePin : TextMarker
	{
        #region Constructors

        #region Public

        public BubblePin (Double lat, Double lng, String description, String text)
			: base (FeatureTypeOption.BubblePin, lat, lng, description, text)
		{
		}

        #endregion

        #endregion
		#region Methods

		#region Public

		#region Settings

		public BubblePinDisplaySettings GetDisplaySettings (DisplayModeOption displayMode)
		{
			return base.GetDisplaySettingsFor (displayMode) as BubblePinDisplaySettings;
		}

        #endregion

        #endregion

        #endregion
    }
}
