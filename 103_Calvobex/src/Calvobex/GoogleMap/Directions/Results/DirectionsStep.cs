using System.Collections.Generic;
using Calvobex.GoogleMap.GeoData;

namespace Calvobex.GoogleMap.Directions.Results
{
    /// <summary> Step of data </summary>
    public class DirectionsStep
    {

        /// <summary> Distance covered by this step </summary>
        public Distance Distance { get; set; }

        /// <summary> Duration covered by this step </summary>
        public Duration Duration { get; set; }

        /// <summary> Ending location for this step </summary>
        public LatLng EndLocation { get; set; }

        /// <summary> Instructions for this step </summary>
        public string Instructions { get; set; }

        /// <summary> A sequence of latitude/longitude pairs for this step </summary>
        public List<LatLng> Path { get; set; }

        /// <summary> Starting location for this step </summary>
        public LatLng StartLocation { get; set; }

        /// <summary> Collection of steps for this step </summary>
        public List<DirectionsStep> StepCollection { get; set; }

        /// <summary> Transit details for this step </summary>
        public TransitDetails Transit { get; set; }

        /// <summary> Travel mode for this step </summary>
        public TravelModeOption? TravelMode { get; set; }
    }
}
