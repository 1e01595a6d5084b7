using System;
using System.Collections.Generic;
using Calvobex.GoogleMap.Exceptions;
using Calvobex.GoogleMap.GeoData;

namespace Calvobex.GoogleMap.Directions
{
    /// <summary>
    /// Represents a portion of a <see cref="DirectionsRoute"/>.
    /// </summary>
    public class DirectionsStep
    {
        private string _encodedLatLngs;
        private LatLng _endLocation;
        private string _instructions;
        private string _maneuver;
        private List<LatLng> _path;
        private LatLng _startLocation;
        private ETravelMode? _travelMode;
        private Distance _distance;
        private Duration _duration;
        private List<DirectionsStep> _steps;
        private TransitDetails _transit;
        private TransitDetails _transitDetails;
        /// <summary>
        /// Describes route as points.
        /// </summary>
        public string EncodedLatLngs
        {
            get { return _encodedLatLngs; }
            set { _encodedLatLngs = value; }
        }

        /// <summary>
        /// Describes the end location of the step.
        /// </summary>
        public LatLng EndLocation
        {
            get { return _endLocation; }
            set { _endLocation = value; }
        }

        /// <summary>
        /// Contains the instructions for the maneuver within the step.
        /// </summary>
        public string Instructions
        {
            get { return _instructions; }
            set { _instructions = value; }
        }

        /// <summary>
        /// Contains the maneuver for the step.
        /// </summary>
        public string Maneuver
        {
            get { return _maneuver; }
            set { _maneuver = value; }
        }

        /// <summary>
        /// Describes route between the furthest pair of points.
        /// </summary>
        public List<LatLng> Path
        {
            get { return _path; }
            set { _path = value; }
        }

        /// <summary>
        /// Describes the start location of the maneuver.
        /// </summary>
        public LatLng StartLocation
        {
            get { return _startLocation; }
            set { _startLocation = value; }
        }

        /// <summary>
        /// Type the steps travelmode. If null this information is not available.
        /// </summary>
        public ETravelMode? TravelMode
        {
            get { return _travelMode; }
            set { _travelMode = value; }
        }

        /// <summary>
        /// Estimated distance.
        /// </summary>
        public Distance Distance
        {
            get { return _distance; }
            set { _distance = value; }
        }

        /// <summary>
        /// Estimated duration.
        /// </summary>
        public Duration Duration
        {
            get { return _duration; }
            set { _duration = value; }
        }

        /// <summary>
        /// Intermediate steps. Used in DirectionsSteps to collect DrivingDirections
        /// </summary>
        public List<DirectionsStep> Steps
        {
            get { return _steps; }
            set { _steps = value; }
        }

        /// <summary>
        /// Outdated! NOT USE.
        /// </summary>
        public TransitDetails Transit
        {
            get { return _transit; }
            set { _transit = value; }
        }

        /// <summary>
        /// Public transit details.
        /// </summary>
        public TransitDetails TransitDetails
        {
            get { return _transitDetails; }
            set { _transitDetails = value; }
        }
        /// <summary>
        /// Initialize a new instance of DirectionsStep class.
        /// </summary>
        /// <param name="encodedLatLngs"></param>
        /// <param name="endLocation"></param>
        /// <param name="instructions"></param>
        /// <param name="maneuver"></param>
        /// <param name="path"></param>
        /// <param name="startLocation"></param>
        /// <param name="travelMode"></param>
        /// <param name="distance"></param>
        /// <param name="duration"></param>
        /// <param name="steps"></param>
        /// <param name="transit"></param>
        /// <param name="transitDetails"></param>
        public DirectionsStep(string encodedLatLngs, LatLng endLocation, string instructions, string maneuver, List<LatLng> path, LatLng startLocation, ETravelMode? travelMode, Distance distance, Duration  duration, List<DirectionsStep> steps, TransitDetails transit, TransitDetails transitDetails)
        {
            EncodedLatLngs = encodedLatLngs;
            EndLocation = endLocation;
            Instructions = instructions;
            Maneuver = maneuver;
            Path = path;
            StartLocation = startLocation;
            TravelMode = travelMode;
            Distance = distance;
            Duration = duration;
            Steps = steps;
            Transit = transit;
            TransitDetails = transitDetails;
        }

        /// <summary>
        /// Builds a step from a context-delimited string rather than from plain JSON. level selects
        /// the delimiter for this level, and nested values are decoded with level + 2 so that their
        /// delimiters differ from this level's.
        /// </summary>
        internal DirectionsStep(string json, uint level)
        {
            string separator = DecodingUtilities.GetNextContext(level);

            // Values are read by fixed position. Only slots 0, 2, 4, 5, 6, 9 and 15 to 19 are read
            // here, so the order of the slots must match the encoder.
            var r = DecodingUtilities.GetContextValues(json, separator);

            // Any slot that holds DecodingUtilities.DataNotAvailable leaves its property null, so
            // a caller has to handle null on every property.
            if (r[0] != DecodingUtilities.DataNotAvailable)
                EncodedLatLngs = DecodingUtilities.DecodeString(r[0]);
            else
                EncodedLatLngs = null;
            if (r[2] != DecodingUtilities.DataNotAvailable)
                EndLocation = new LatLng(r[2]);
            else
                EndLocation = null;
            if (r[5] != DecodingUtilities.DataNotAvailable)
                Instructions = DecodingUtilities.DecodeString(r[5]);
            else
                Instructions = null;
            if (r[6] != DecodingUtilities.DataNotAvailable)
                Maneuver = DecodingUtilities.DecodeString(r[6]);
            else
                Maneuver = null;
            if (r[4] != DecodingUtilities.DataNotAvailable)
            {
                // The list is created first because GetLatLngs fills the list it is given.
                Path = new List<LatLng>();
                DecodingUtilities.GetLatLngs(Path, r[4]);
            }
            else
                Path = null;
            if (r[15] != DecodingUtilities.DataNotAvailable)
                StartLocation = new LatLng(r[15]);
            else
                StartLocation = null;
            // A travel-mode text that TravelModes does not recognise is left to TravelModes to
            // handle. This constructor does not catch anything from that call.
            if (r[16] != DecodingUtilities.DataNotAvailable)
                TravelMode = TravelModes.TravelModeFromString(DecodingUtilities.DecodeString(r[16]));
            else
                TravelMode = null;
            if (r[9] != DecodingUtilities.DataNotAvailable)
                Distance = new Distance(r[9], level + 2);
            else
                Distance = null;
            if (r[17] != DecodingUtilities.DataNotAvailable)
                Duration = new Duration(r[17], level + 2);
            else
                Duration = null;
            // Nested steps are never decoded here, so Steps is always null after this constructor.
            Steps = null;
            // Transit and TransitDetails have no else branch, so a missing slot leaves them at
            // their default of null.
            if (r[18] != DecodingUtilities.DataNotAvailable)
                Transit = new TransitDetails(r[18], level + 2);
            if (r[19] != DecodingUtilities.DataNotAvailable)
                TransitDetails = new TransitDetails(r[19], level + 2);
        }

        /// <summary>
        /// Clear all properties.
        /// </summary>
        public void Clear()
        {
            EncodedLatLngs = null;
            EndLocation = null;
            Instructions = null;
            Maneuver = null;
            Path = null;
            StartLocation = null;
            Distance = null;
            Duration = null;
            Steps = null;
            Transit = null;
            TransitDetails = null;
            // TravelMode is nullable, so clearing it means the mode is unknown rather than some
            // default mode.
            TravelMode = null;
        }
    }
}
