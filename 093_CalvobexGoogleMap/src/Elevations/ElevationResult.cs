using System;

namespace Calvobex.GoogleMap.Elevations
{
    /// <summary>
    /// Provides elevation data for a single location.
    /// </summary>
    public class ElevationResult
    {
        /// <summary>
        /// The elevation at the location.
        /// </summary>
        public double? Elevation { get; set; }

        /// <summary>
        /// The resolution of the elevation value.
        /// </summary>
        public double? Resolution { get; set; }

        /// <summary>
        /// Location of the query.
        /// </summary>
        public Calvobex.GoogleMap.GeoData.LatLng Location { get; set; }

        /// <summary>
        /// Initializes a new instance of the Calvobex.GoogleMap.Elevations.ElevationResult class.
        /// </summary>
        public ElevationResult(double elevation, double resolution, Calvobex.GoogleMap.GeoData.LatLng location)
        {
            this.Elevation = elevation;
            this.Resolution = resolution;
            this.Location = location;
        }
        /// <summary>
        /// Fields are split on the single character whose code is size. Only fields 0, 2 and 5 are
        /// read, so data must hold at least six fields or indexing throws. An empty field yields
        /// null rather than zero.
        /// </summary>
        internal ElevationResult(string data, uint size)
        {
            string split = ((char)size).ToString();
            string[] results = data.Split(new[] { split }, StringSplitOptions.None);

            // double.Parse uses the current culture, so the sender's decimal separator must match
            // it.
            this.Elevation = results[0] != string.Empty ? double.Parse(results[0]) : (double?)null;
            this.Resolution = results[2] != string.Empty ? double.Parse(results[2]) : (double?)null;
            this.Location = results[5] != string.Empty ? new Calvobex.GoogleMap.GeoData.LatLng(results[5]) : null;
        }
    }
}
