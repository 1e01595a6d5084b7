/*
 * A ball pin is a TextMarker at the given latitude and longitude that carries a description and a
 * text, tagged with the BallPin feature type, and it adds a typed lookup of its display settings.
 */
using System;
using Calvobex.GoogleMap.DisplaySettings;
using Calvobex.GoogleMap.DisplaySettings.Markers;

namespace Calvobex.GoogleMap.Features.Markers
{
	public class BallPin : TextMarker
	{
        #region Constructors

        #region Public

        public BallPin (Double lat, Double lng, String description, String text)
			: base (FeatureTypeOption.BallPin, lat, lng, description, text)
		{
		}

        #endregion

        #endregion

        #region Methods

        #region Public

        #region Settings

        public BallPinDisplaySettings GetDisplaySettings (DisplayModeOption displayMode)
		{
			// The `as` cast returns null rather than throwing when the base lookup yields null or
			// settings of some other type.
			return base.GetDisplaySettingsFor (displayMode) as BallPinDisplaySettings;
		}

        #endregion

        #endregion

        #endregion
    }
}
