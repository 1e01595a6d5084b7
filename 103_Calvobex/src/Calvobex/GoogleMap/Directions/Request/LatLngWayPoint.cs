/*
 * A coordinate waypoint, and one of the two IWayPoint types DirectionsRequest.Validate accepts in
 * its waypoint list. Latitude, longitude and a Stopover flag are kept as plain fields behind
 * get/set properties.
 */
using System.Diagnostics;

namespace Calvobex.GoogleMap.Directions.Request
{
    public class LatLngWayPoint : IWayPoint
    {
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private double gqd;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private double gqe;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private bool gqf;

        public double Lat
        {
            get
            {
                return gqd;
            }
            set
            {
                gqd = value;
            }
        }

        public double Lng
        {
            get
            {
                return gqe;
            }
            set
            {
                gqe = value;
            }
        }

        public bool Stopover
        {
            get
            {
                return gqf;
            }
            set
            {
                gqf = value;
            }
        }

        /// <summary>
        /// Stores every argument as given with no range check on the coordinates. Argument order
        /// matters: latitude, then longitude, then the stopover flag.
        /// </summary>
        public LatLngWayPoint(double lat, double lng, bool stopover)
        {
            Lat = lat;
            Lng = lng;
            Stopover = stopover;
        }
    }
}
