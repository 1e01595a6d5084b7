/*
 * Holds a driving departure time and an optional traffic model, which DirectionsRequest.Validate
 * reads for its time check.
 */
using System;
using System.Diagnostics;

namespace Calvobex.GoogleMap.Directions.Request
{
    public class DrivingChoice
    {
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private DateTime gpz;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private TrafficModelOption? gqa;

        public DateTime DepartureTime
        {
            get
            {
                return gpz;
            }
            set
            {
                gpz = value;
            }
        }

        public TrafficModelOption? TrafficModel
        {
            get
            {
                return gqa;
            }
            set
            {
                gqa = value;
            }
        }

        public DrivingChoice()
        {
            // Stamped with the local clock at construction, so the value starts going stale and
            // fails validation after about a minute.
            DepartureTime = DateTime.Now;
            TrafficModel = null;
        }
    }
}
