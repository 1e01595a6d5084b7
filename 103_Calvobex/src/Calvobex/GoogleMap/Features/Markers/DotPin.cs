using System;

namespace Calvobex.GoogleMap.Features.Markers
{
	/// <summary>
	/// A dot pin is a marker with 1 dot only. The description of the marker is displayed in the infowindow that opens when the marker is hit.
	/// </summary>
	public class DotPin : Marker
	{
        #region Constructors

        #region Public

        public DotPin (Double lat, Double lng, String description)
			: base (FeatureTypeOption.DotPin, lat, lng, description)
		{
		}

		#endregion

		#endregion
	}
}
