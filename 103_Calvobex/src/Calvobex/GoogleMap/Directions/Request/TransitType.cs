/*
 * Holds transit settings: departure and arrival times, an optional list of transit modes and an
 * optional routing preference. All four are plain get/set properties with no checks, and
 * DirectionsRequest.Validate never reads this object, so nothing shown checks these values.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;

namespace Calvobex.GoogleMap.Directions.Request
{
    public class TransitType
    {
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private DateTime gqg;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private DateTime gqh;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private List<TransitModeOption> gqi;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private TransitRoutePreferenceOption? gqj;

        public DateTime DepartureTime
        {
            get
            {
                return gqg;
            }
            set
            {
                gqg = value;
            }
        }

        public DateTime ArrivalTime
        {
            get
            {
                return gqh;
            }
            set
            {
                gqh = value;
            }
        }

        public List<TransitModeOption> ModeCollection
        {
            get
            {
                return gqi;
            }
            set
            {
                gqi = value;
            }
        }

        public TransitRoutePreferenceOption? RoutingPreference
        {
            get
            {
                return gqj;
            }
            set
            {
                gqj = value;
            }
        }

        public TransitType()
        {
            // Both times are set from the DateMatcher helper, each from its own call. Nothing here
            // ensures that ArrivalTime falls after DepartureTime.
            DepartureTime = DateMatcher.IsMatchingDate();
            ArrivalTime = DateMatcher.IsMatchingDate();
            // Both stay null until a caller assigns them, so code reading ModeCollection must
            // allow for null.
            ModeCollection = null;
            RoutingPreference = null;
        }
    }
}
