using System.Linq;
using System.Security;
namespace Calvobex.GoogleMap.Directions
{
    /// <summary>
    ///  This class defines an transit details object that describes the specifics about the step.
    /// </summary>
    ///
    public class TransitDetails
    {
        #region Private
        private TransitStop _arrivalStop = null;

        private Time _arrivalTime = null;

        private TransitStop _departureStop = null;

        private Time _departureTime = null;

        private string _headsign = null;

        private int? _headway = null;

        private TransitLine _line = null;

        private int? _numStops = null;

        private string _tripShortName = null;
        #endregion
        /// <summary>
        /// 	The arrival stop for this leg of the journey.
        /// </summary>
        ///
        public TransitStop ArrivalStop
        {
            get
            {
                return _arrivalStop;
            }

            set
            {
                _arrivalStop = value;
            }
        }

        /// <summary>
        /// 	The arrival time.
        /// </summary>
        ///
        public Time ArrivalTime
        {
            get
            {
                return _arrivalTime;
            }

            set
            {
                _arrivalTime = value;
            }
        }

        /// <summary>
        /// 	The departure stop for this leg of the journey.
        /// </summary>
        ///
        public TransitStop DepartureStop
        {
            get
            {
                return _departureStop;
            }

            set
            {
                _departureStop = value;
            }
        }

        /// <summary>
        /// 	The departure time.
        /// </summary>
        ///
        public Time DepartureTime
        {
            get
            {
                return _departureTime;
            }

            set
            {
                _departureTime = value;
            }
        }

        /// <summary>
        /// 	The text of the headsign of the vehicle as it appears on the vehicle itself.
        /// </summary>
        /// <remarks>
        /// 	The headsign is often displayed on the outside of the vehicle for the benefit of
        /// passengers standing at the stop.
        /// </remarks>
        ///
        public string Headsign
        {
            get
            {
                return _headsign;
            }

            set
            {
                _headsign = value;
            }
        }

        /// <summary>
        /// 	The expected number of seconds between subsequent vehicle departures at the
        /// departure stop.
        /// </summary>
        /// <remarks>
        /// 	This is provided as an indication to passengers of the expected frequency of
        /// service (e.g. bus every 10 minutes / every 20 minutes / every 2 hours.
        /// </remarks>
        ///
        public int? Headway
        {
            get
            {
                return _headway;
            }

            set
            {
                _headway = value;
            }
        }

        /// <summary>
        /// 	Information about the transit line used in this step.
        /// </summary>
        ///
        public TransitLine Line
        {
            get
            {
                return _line;
            }

            set
            {
                _line = value;
            }
        }

        /// <summary>
        /// 	The number of stops between the departure and arrival stops.
        /// </summary>
        /// <remarks>
        /// 	This count includes the arrival stop, but not the departure stop.
        /// </remarks>
        ///
        public int? NumStops
        {
            get
            {
                return _numStops;
            }

            set
            {
                _numStops = value;
            }
        }

        /// <summary>
        /// 	The short name of the trip.
        /// </summary>
        /// <remarks>
        /// 	A trip represents the journey taken by a particular vehicle calling at a series of
        /// stops; the short name can be on the vehicles headboard (or signboard). Often, this is a
        /// numeric string.
        /// </remarks>
        ///
        public string TripShortName
        {
            get
            {
                return _tripShortName;
            }

            set
            {
                _tripShortName = value;
            }
        }

        /// <summary>
        /// Builds the step details from one delimited record; any part marked with
        /// StringParser.NullValue leaves its property null.
        /// </summary>
        internal TransitDetails(string data, uint level)
        {
            // The separator depends on level, and every nested object is parsed at level + 2, so
            // each depth of nesting keeps its own separator.
            string separator = StringParser.GetSeparator(level);
            string[] parts = StringParser.SplitData(data, separator);
            // Indexes are not in property order: arrival stop 0, arrival time 2, headsign 4,
            // departure stop 5, departure time 6, stop count 9, headway 15, line 16, trip short
            // name 17. A record with fewer than 18 parts throws IndexOutOfRangeException.
            ArrivalStop = (parts[0] != StringParser.NullValue) ? new TransitStop(parts[0], level + 2) : null;
            ArrivalTime = (parts[2] != StringParser.NullValue) ? new Time(parts[2], level + 2) : null;
            DepartureStop = (parts[5] != StringParser.NullValue) ? new TransitStop(parts[5], level + 2) : null;
            DepartureTime = (parts[6] != StringParser.NullValue) ? new Time(parts[6], level + 2) : null;
            // Only plain text parts are unescaped here; nested stops, times and the line get their
            // raw part and parse it themselves.
            Headsign = (parts[4] != StringParser.NullValue) ? parts[4].Unescape() : null;
            // The cast to int? lets the null branch and the parsed value share one type; a
            // NullValue part leaves Headway null rather than 0.
            Headway = (parts[15] != StringParser.NullValue) ? (int?)StringParser.ParseInt(parts[15]) : null;
            Line = (parts[16] != StringParser.NullValue) ? new TransitLine(parts[16], level + 2) : null;
            NumStops = (parts[9] != StringParser.NullValue) ? (int?)StringParser.ParseInt(parts[9]) : null;
            TripShortName = (parts[17] != StringParser.NullValue) ? parts[17].Unescape() : null;
        }

        /// <summary>
        /// 	A TransitDetails object contains additional information about the step that is only
        /// relevant to transit leg, such as the arrival and departure stops and times.
        /// </summary>
        ///
        public TransitDetails(TransitStop arrivalStop, Time arrivalTime, TransitStop departureStop, Time departureTime, string headsign, int? headway, TransitLine line, int? numStops, string tripShortName)
        {
            ArrivalStop = arrivalStop;
            ArrivalTime = arrivalTime;
            DepartureStop = departureStop;
            DepartureTime = departureTime;
            Headsign = headsign;
            Headway = headway;
            Line = line;
            NumStops = numStops;
            TripShortName = tripShortName;
        }

        /// <summary>
        /// 	Removes all elements from the <see cref= "TransitDetails"/>
        /// </summary>
        ///
        public void Clear()
        {
            ArrivalStop = null;
            ArrivalTime = null;
            DepartureStop = null;
            DepartureTime = null;
            Headsign = null;
            Headway = null;
            Line = null;
            NumStops = null;
            TripShortName = null;
        }
    }

}
