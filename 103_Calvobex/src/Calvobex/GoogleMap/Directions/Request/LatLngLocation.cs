/*
 * A coordinate pair that is one of the two ILocation types DirectionsRequest.Validate accepts as
 * origin or destination.
 */
using System.Diagnostics;

namespace Calvobex.GoogleMap.Directions.Request
{
    public class LatLngLocation : ILocation
    {
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private double gqb;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private double gqc;

        public double Lat
        {
            get
            {
                return gqb;
            }
            set
            {
                gqb = value;
            }
        }

        public double Lng
        {
            get
            {
                return gqc;
            }
            set
            {
                gqc = value;
            }
        }

        /// <summary>
        /// Stores both values as given, latitude first then longitude, with no range check, so
        /// out-of-range coordinates pass through unchanged.
        /// </summary>
        public LatLngLocation(double lat, double lng)
        {
            Lat = lat;
            Lng = lng;
        }
    }
}
