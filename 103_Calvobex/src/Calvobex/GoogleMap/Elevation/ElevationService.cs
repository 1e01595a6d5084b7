/*
 * Turns a numeric status and raw response text into an ElevationStatusOption and a parsed list of
 * ElevationResult, then raises ElevationServiceCompleted with both. ElevationService holds an
 * invoker but only handles responses passed to HandleResponse. LocationElevationRequest holds an
 * ordered list of locations and compares by its contents.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Calvobex.GoogleMap.Exceptions;
using Calvobex.GoogleMap.GeoData;

namespace Calvobex.GoogleMap.Elevation
{
    public class ElevationResult
    {
        public LatLng Location { get; set; }

        public double? Elevation { get; set; }

        public double? Resolution { get; set; }
    }

    public class ElevationService
    {
        public event EventHandler<ElevationServiceCompletedEventArgs> ElevationServiceCompleted;

        private readonly ElevationInvoker _invoker;

        internal ElevationService(ElevationInvoker invoker)
        {
            _invoker = invoker;
        }

        internal void HandleResponse(int status, string data)
        {
            // With no subscribers the method returns before parsing, so the response text is never
            // read.
            if (ElevationServiceCompleted == null)
                return;

            // The cast does not check the value, so a status outside the enum's named members
            // still passes through.
            var elevationStatus = (ElevationStatusOption)status;

            var results = ElevationResultParser.ParseResults(0, data);

            ElevationServiceCompleted(this, new ElevationServiceCompletedEventArgs(elevationStatus, results));
        }
    }

    public class ElevationServiceCompletedEventArgs : EventArgs
    {
        public ElevationStatusOption Status { get; set; }
        public List<ElevationResult> Results { get; set; }

        public ElevationServiceCompletedEventArgs(ElevationStatusOption status, List<ElevationResult> results)
        {
            Status = status;
            Results = results;
        }
    }

    public class LocationElevationRequest
    {
        public List<LatLng> LocationCollection { get; private set; }

        public LocationElevationRequest()
        {
            LocationCollection = new List<LatLng>();
        }

        public override bool Equals(object obj)
        {
            var x = obj as LocationElevationRequest;
            bool xNull = (x == null);

            if (xNull)
                return false;

            // Order matters here: the same locations in a different order are not equal.
            return LocationCollection.SequenceEqual(x.LocationCollection);

        }

        public override int GetHashCode()
        {
            int hashCode = 0;
            // XOR ignores order, so sequence-equal lists always hash alike; a location listed
            // twice cancels out, and an empty list hashes to 0.
            foreach (var location in LocationCollection)
                hashCode ^= location.GetHashCode();

            return hashCode;
        }
    }
}
