using System;
using Calvobex.GoogleMap.JavaScript;

namespace Calvobex.GoogleMap.Directions
{
    /// <summary>
    /// Contains options for requests of travelmode <see cref="ETravelMode.Driving"/>.
    /// </summary>
    public class DrivingOptions : WebMessage
    {
        private DateTime _departureTime;
        private ETrafficModel? _trafficModel;

        /// <summary>
        /// The time goes into the request exactly as stored. This class does not convert Kind or
        /// time zone.
        /// </summary>
        public DateTime DepartureTime
        {
            get { return _departureTime; }
            set { _departureTime = value; }
        }
        public ETrafficModel? TrafficModel
        {
            get { return _trafficModel; }
            set { _trafficModel = value; }
        }

        /// <summary>
        /// Initializes a new instance of DrivingOptions class.
        /// </summary>
        /// <param name="departureTime">Initializes <see cref="DepartureTime"/> property.</param>
        /// <param name="trafficModel">Initializes <see cref="TrafficModel"/> property.</param>
        public DrivingOptions(DateTime departureTime, ETrafficModel? trafficModel = null)
        {
            DepartureTime = departureTime;
            TrafficModel = trafficModel;
        }

        /// <summary>
        /// Writes DepartureTime first and then, if it is set, the traffic model, each using this
        /// level's delimiter.
        /// </summary>
        internal override string ToJson(uint level)
        {
            string separator = DecodingUtilities.GetNextContext(level);
            string json = DataClientUtilities.EncodeDateTime(DepartureTime, separator);
            // When TrafficModel is null the traffic-model field is left out entirely rather than
            // sent empty.
            if (TrafficModel.HasValue)
                json += DataClientUtilities.EncodeString(TrafficModels.TrafficModelToString(TrafficModel.Value), separator);
            return json;
        }
    }
}
