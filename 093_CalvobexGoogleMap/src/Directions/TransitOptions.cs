/*
 * Holds transit settings for a directions request and writes them as a JavaScript object literal
 * for the map script. Every member is optional: a null member is left out of the literal, so an
 * instance built with all nulls serializes to an object with no keys.
 */
using Calvobex.GoogleMap.JavaScript;
using System;
using System.Collections.Generic;

namespace Calvobex.GoogleMap.Directions
{
    public class TransitOptions : WebMessage
    {
        private DateTime? arrivalTime = (DateTime?)null;
        private DateTime? departureTime = (DateTime?)null;
        private List<ETransitMode> modes = (List<ETransitMode>)null;
        private ETransitRoutePreference? routingPreference = (ETransitRoutePreference?)null;

        public DateTime? ArrivalTime
        {
            get
            {
                return this.arrivalTime;
            }
            set
            {
                this.arrivalTime = value;
            }
        }

        public DateTime? DepartureTime
        {
            get
            {
                return this.departureTime;
            }
            set
            {
                this.departureTime = value;
            }
        }

        /// <summary>
        /// The list is kept by reference, so items added after construction still appear in the
        /// next ToScriptObject call. An empty list writes an empty array.
        /// </summary>
        public List<ETransitMode> Modes
        {
            get
            {
                return this.modes;
            }
            set
            {
                this.modes = value;
            }
        }

        public ETransitRoutePreference? RoutingPreference
        {
            get
            {
                return this.routingPreference;
            }
            set
            {
                this.routingPreference = value;
            }
        }

        public TransitOptions(DateTime? arrivalTime, DateTime? departureTime, List<ETransitMode> modes, ETransitRoutePreference? routingPreference)
        {
            this.ArrivalTime = arrivalTime;
            this.Modes = modes;
            this.DepartureTime = departureTime;
            this.RoutingPreference = routingPreference;
        }

        internal override string ToScriptObject(uint level)
        {
            // Each member that is present carries its own trailing comma, except
            // routingPreference, which comes last and is written without one. Modes are written as
            // the enum member names upper-cased with the invariant culture. Both times are
            // converted with the same level.
            return "{ " + (this.ArrivalTime.HasValue ? "'arrivalTime': " + TimeUtils.ToJavaScript(this.ArrivalTime.Value, level) + ", " : "") + (this.DepartureTime.HasValue ? "'departureTime': " + TimeUtils.ToJavaScript(this.DepartureTime.Value, level) + ", " : "") + (this.Modes != null ? "'modes': [ " + string.Join(", ", this.Modes.ConvertAll<string>(p => "'" + p.ToString().ToUpperInvariant() + "'")) + " ], " : "") + (this.RoutingPreference.HasValue ? "'routingPreference': '" + TransitUtils.ToJavaScript(this.RoutingPreference.Value) + "'" : "") + " }";
        }
    }
}
