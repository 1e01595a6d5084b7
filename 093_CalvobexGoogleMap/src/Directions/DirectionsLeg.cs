/*
 * Holds one leg of a directions route: start and end addresses and coordinates, its steps, via
 * waypoints, arrival and departure times, distance, and durations with and without traffic. Values
 * come either from the public constructor or from the internal one. The internal constructor
 * splits a delimited message by the separator for its nesting level and hands each nested part to
 * the matching type's own parsing constructor. Any field may be null, either because the caller
 * passed null or because the message holds WebMessageParser.NullValue at that position. Clear
 * empties the collections and delegates to the nested objects, leaving addresses and locations as
 * they are.
 */
using System;
using System.Collections.Generic;
using Calvobex.GoogleMap.GeoData;
using Calvobex.GoogleMap.JavaScript;

namespace Calvobex.GoogleMap.Directions
{
    public class DirectionsLeg
    {
        #region Declares

        private string endAddress;

        private LatLng endLocation;

        private string startAddress;

        private LatLng startLocation;

        /// <summary>
        /// The steps of this leg; when parsed from a message, the list is created empty and then
        /// filled by WebMessageParser.FillList.
        /// </summary>
        private List<DirectionsStep> steps;

        private List<LatLng> viaWaypoints;

        private Time arrivalTime;

        private Time departureTime;

        private Distance distance;

        private Duration duration;

        private Duration durationInTraffic;

        public string EndAddress
        {
            get { return this.endAddress; }
            set { this.endAddress = value; }
        }

        public LatLng EndLocation
        {
            get { return this.endLocation; }
            set { this.endLocation = value; }
        }

        public string StartAddress
        {
            get { return this.startAddress; }
            set { this.startAddress = value; }
        }

        public LatLng StartLocation
        {
            get { return this.startLocation; }
            set { this.startLocation = value; }
        }

        public List<DirectionsStep> Steps
        {
            get { return this.steps; }
            set { this.steps = value; }
        }

        public List<LatLng> ViaWaypoints
        {
            get { return this.viaWaypoints; }
            set { this.viaWaypoints = value; }
        }

        public Time ArrivalTime
        {
            get { return this.arrivalTime; }
            set { this.arrivalTime = value; }
        }

        public Time DepartureTime
        {
            get { return this.departureTime; }
            set { this.departureTime = value; }
        }

        public Distance Distance
        {
            get { return this.distance; }
            set { this.distance = value; }
        }

        public Duration Duration
        {
            get { return this.duration; }
            set { this.duration = value; }
        }

        public Duration DurationInTraffic
        {
            get { return this.durationInTraffic; }
            set { this.durationInTraffic = value; }
        }

        #endregion

        #region Constructors & Destructor

        public DirectionsLeg(string endAddress, LatLng endLocation, string startAddress, LatLng startLocation,
                             List<DirectionsStep> steps, List<LatLng> viaWaypoints,
                             Time arrivalTime, Time departureTime,
                             Distance distance, Duration duration, Duration durationInTraffic)
        {
            this.EndAddress = endAddress;
            this.EndLocation = endLocation;
            this.StartAddress = startAddress;
            this.StartLocation = startLocation;
            this.Steps = steps;
            this.ViaWaypoints = viaWaypoints;
            this.ArrivalTime = arrivalTime;
            this.DepartureTime = departureTime;
            this.Distance = distance;
            this.Duration = duration;
            this.DurationInTraffic = durationInTraffic;
        }

        /// <summary>
        /// Reads by fixed position rather than in field order: 0 end address, 2 end location, 4
        /// steps, 5 start address, 6 start location, 9 departure time, 15 via waypoints, 16 arrival
        /// time, 17 distance, 18 duration, 19 duration in traffic. The split must yield at least
        /// twenty parts, or the indexing throws IndexOutOfRangeException; positions not listed here
        /// are never read.
        /// </summary>
        internal DirectionsLeg(string message, uint level)
        {
            string separator = WebMessageParser.GetSeparator(level);
            string[] parts = WebMessageParser.Split(message, separator);
            if (parts[0] != WebMessageParser.NullValue)
                this.EndAddress = WebMessageParser.ParseString(parts[0]);
            else this.EndAddress = null;
            // LatLng is built from the raw part with no level argument, unlike the Time, Distance
            // and Duration parts further down.
            if (parts[2] != WebMessageParser.NullValue)
                this.EndLocation = new LatLng(parts[2]);
            else this.EndLocation = null;
            if (parts[5] != WebMessageParser.NullValue)
                this.StartAddress = WebMessageParser.ParseString(parts[5]);
            else this.StartAddress = null;
            if (parts[6] != WebMessageParser.NullValue)
                this.StartLocation = new LatLng(parts[6]);
            else this.StartLocation = null;
            if (parts[4] != WebMessageParser.NullValue)
            {
                this.Steps = new List<DirectionsStep>();
                // The steps are nested inside this leg, so the list is split with the separator
                // for level + 2 instead of this level's.
                WebMessageParser.FillList(this.Steps, parts[4], level + 2);
            }
            else this.Steps = null;
            if (parts[15] != WebMessageParser.NullValue)
            {
                this.ViaWaypoints = new List<LatLng>();
                // Unlike the steps list, this FillList call gets no level argument.
                WebMessageParser.FillList(this.ViaWaypoints, parts[15]);
            }
            else this.ViaWaypoints = null;
            // Each Time, Distance and Duration is parsed from its part at level + 2, the same
            // depth as the steps.
            if (parts[16] != WebMessageParser.NullValue)
                this.ArrivalTime = new Time(parts[16], level + 2);
            else this.ArrivalTime = null;
            if (parts[9] != WebMessageParser.NullValue)
                this.DepartureTime = new Time(parts[9], level + 2);
            else this.DepartureTime = null;
            if (parts[17] != WebMessageParser.NullValue)
                this.Distance = new Distance(parts[17], level + 2);
            else this.Distance = null;
            if (parts[18] != WebMessageParser.NullValue)
                this.Duration = new Duration(parts[18], level + 2);
            else this.Duration = null;
            if (parts[19] != WebMessageParser.NullValue)
                this.DurationInTraffic = new Duration(parts[19], level + 2);
            else this.DurationInTraffic = null;
        }

        #endregion

        #region Methods

        /// <summary>
        /// Works in place: lists are emptied and the nested time, distance and duration objects run
        /// their own Clear. Null members are skipped and stay null, and EndAddress, StartAddress
        /// and both locations are not touched.
        /// </summary>
        public void Clear()
        {
            if (this.Steps != null)
            {
                this.Steps.Clear();
            }
            if (this.ViaWaypoints != null)
            {
                this.ViaWaypoints.Clear();
            }
            if (this.ArrivalTime != null)
            {
                this.ArrivalTime.Clear();
            }
            if (this.DepartureTime != null)
            {
                this.DepartureTime.Clear();
            }
            if (this.Distance != null)
            {
                this.Distance.Clear();
            }
            if (this.Duration != null)
            {
                this.Duration.Clear();
            }
            if (this.DurationInTraffic != null)
            {
                this.DurationInTraffic.Clear();
            }
        }

        #endregion
    }
}
