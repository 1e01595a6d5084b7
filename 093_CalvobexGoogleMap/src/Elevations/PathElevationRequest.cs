/*
 * Elevation request along a path, asking for a given number of samples.
 */
using System;
using System.Collections.Generic;
using Calvobex.GoogleMap.GeoData;
using Calvobex.GoogleMap.JavaScript;

namespace Calvobex.GoogleMap.Elevations
{
    public class PathElevationRequest : WebMessage
    {
        public List<LatLng> Path { get; private set; }
        public int Samples { get; set; } = 0;

        public PathElevationRequest(int sampleCount, List<LatLng> path)
        {
            this.Samples = sampleCount;
            this.Path = path;
        }

        /// <summary>
        /// Fills two placeholders in the base template. [SampleCount] gets Samples as text, so 256
        /// becomes "256", and {LocationCollection} gets the text of every path point joined without
        /// separators.
        /// </summary>
        internal override string GetMessageString(UInt32 pointSetId)
        {
            string resultString = base.GetMessageString(pointSetId);
            string locationString = string.Empty;

            foreach (LatLng latlng in this.Path)
            {
                locationString += latlng.ToString();
            }

            resultString = resultString.Replace("[SampleCount]", this.Samples.ToString());

            return resultString.Replace("{LocationCollection}", locationString);
        }
    }
}
