namespace Calvobex.GoogleMap.Directions.Results
{
    /// <summary> Transit Details </summary>
    public class TransitDetails
    {
        /// <summary> Arrival stop </summary>
        public TransitStop ArrivalStop { get; set; }

        /// <summary> Departure stop </summary>
        public TransitStop DepartureStop { get; set; }

        /// <summary> Arrival time </summary>
        public DirectionsDateTime ArrivalTime { get; set; }

        /// <summary> Departure time </summary>
        public DirectionsDateTime DepartureTime { get; set; }

        /// <summary> Headsign </summary>
        public string HeadSign { get; set; }

        /// <summary> Headway in seconds </summary>
        public int? HeadWay { get; set; }

        /// <summary> Transit line </summary>
        public TransitLine Line { get; set; }

        /// <summary> Number of stops </summary>
        public int? NumberOfStops { get; set; }
    }
}
