/*
 * Elevation request for a set of separate points, serialized by filling in the base message
 * template.
 */
using System;
using System.Collections.Generic;
using Calvobex.GoogleMap.GeoData;
using Calvobex.GoogleMap.JavaScript;

namespace Calvobex.GoogleMap.Elevations
{
    public class LocationElevationRequest : WebMessage
    {
        public List<LatLng> Locations { get; private set; }

        public LocationElevationRequest(List<LatLng> locations)
        {
            this.Locations = locations;
        }

        /// <summary>
        /// The text of each LatLng is appended with no separator and replaces the
        /// {LocationCollection} placeholder. An empty list leaves an empty string there.
        /// </summary>
        internal override string GetMessageString(UInt32 pointSetId)
        {
            string resultString = base.GetMessageString(pointSetId);
            string locationString = string.Empty;

            foreach (LatLng latlng in this.Locations)
            {
                locationString += latlng.ToString();
            }

            return resultString.Replace("{LocationCollection}", locationString);
        }
    }
}
