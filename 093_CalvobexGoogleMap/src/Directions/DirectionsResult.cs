using Calvobex.GoogleMap.JavaScript;
using System.Collections.Generic;

namespace Calvobex.GoogleMap.Directions
{
    /// <summary>
    /// Routes, travel modes and geocoded waypoints returned for a directions request. Each list is
    /// null when the response did not carry that property.
    /// </summary>
    public class DirectionsResult
    {
        private List<DirectionsRoute> m_routes;
        private List<ETravelMode> m_availableTravelModes;
        private List<DirectionsGeocodedWaypoint> m_geocodedWaypoints;

        /// <summary>
        /// Required. An array of DirectionsRoutes, each consisting of information about the legs and steps to take to go from the origin to the destination. 
        /// (Since the Directions API does not currently support alternative routes, this array will only ever contain a single entry.)
        /// </summary>
        public List<DirectionsRoute> Routes { get => m_routes; set => m_routes = value; }
        /// <summary>
        /// Required. List of ETravelMode representing the travel modes available for this request.
        /// </summary>
        public List<ETravelMode> AvailableTravelModes { get => m_availableTravelModes; set => m_availableTravelModes = value; }
        /// <summary>
        /// Required. Geocoded waypoints, each consisting of place details for the origin, destination, and waypoints.
        /// </summary>
        public List<DirectionsGeocodedWaypoint> GeocodedWaypoints { get => m_geocodedWaypoints; set => m_geocodedWaypoints = value; }

        public DirectionsResult(List<DirectionsRoute> routes, List<ETravelMode> availableTravelModes,
            List<DirectionsGeocodedWaypoint> geocodedWaypoints)
        {
            Routes = routes;
            AvailableTravelModes = availableTravelModes;
            GeocodedWaypoints = geocodedWaypoints;
        }

        /// <summary>
        /// Parses a JavaScript object text into this result. The split array is indexed by
        /// EMainObjectProperty, so the order of that enum must match the property order the
        /// splitter produces.
        /// </summary>
        internal DirectionsResult(string propertyValue, uint recursiveLevel)
        {
            // Nested objects are one indentation step deeper, so recursiveLevel selects the
            // indentation that separates this object's own properties from those of its children.
            string indentation = Util.Indent(recursiveLevel);
            string[] array = Util.GetPartialJsCodeSplitForObject(propertyValue, indentation);
            // A property reported as undefined leaves the list null, not empty, so callers can
            // tell a missing property from one with zero entries.
            if (array[(int)EMainObjectProperty.Routes] != Util.Undefined)
            {
                this.Routes = new List<DirectionsRoute>();
                Util.FillListWithJsCodeObjects(this.Routes, array[(int)EMainObjectProperty.Routes], 
                    recursiveLevel + WebMessage.IncrementIndentation);
            }
            else this.Routes = null;
            // Travel modes are read as plain strings first and then mapped one by one to
            // ETravelMode.
            if (array[(int)EMainObjectProperty.AvailableTravelModes] != Util.Undefined)
            {
                this.AvailableTravelModes = new List<ETravelMode>();
                var items = new List<string>();
                Util.FillListWithJsCodeObjects(items, array[(int)EMainObjectProperty.AvailableTravelModes],
                    recursiveLevel + WebMessage.IncrementIndentation);
                foreach (var item in items) this.AvailableTravelModes.Add(item.JsToENum<ETravelMode>());
            }
            else this.AvailableTravelModes = null;
            if (array[(int)EMainObjectProperty.GeocodedWaypoints] != Util.Undefined)
            {
                this.GeocodedWaypoints = new List<DirectionsGeocodedWaypoint>();
                Util.FillListWithJsCodeObjects(this.GeocodedWaypoints, 
                    array[(int)EMainObjectProperty.GeocodedWaypoints],
                    recursiveLevel + WebMessage.IncrementIndentation);
            }
            else this.GeocodedWaypoints = null;
        }

        /// <summary>
        /// Clears nested items before their lists and then drops the references. Throws if any list
        /// is already null, including after a previous Clear or when the response lacked that
        /// property.
        /// </summary>
        public void Clear()
        {
            foreach (var item in Routes) item.Clear();
            Routes.Clear();
            Routes = null;
            AvailableTravelModes.Clear();
            AvailableTravelModes = null;
            foreach (var item in GeocodedWaypoints) item.Clear();
            GeocodedWaypoints.Clear();
            GeocodedWaypoints = null;
        }
    }
}
