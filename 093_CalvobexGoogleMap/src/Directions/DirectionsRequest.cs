using Calvobex.GoogleMap.JavaScript;
using System.Collections.Generic;

namespace Calvobex.GoogleMap.Directions
{
    /// <summary>
    /// Request payload sent to the map page. Every optional member is nullable and starts null, so
    /// an unset option can be told apart from an explicit false or default value.
    /// </summary>
    public class DirectionsRequest : WebMessage
    {
        private DirectionsPlace m_destination;
        private DirectionsPlace m_origin;
        private ETravelMode m_travelMode;
        /// <summary>
        /// Nullable so that "not specified" stays distinct from false; only a non-null value
        /// expresses a choice.
        /// </summary>
        private bool? m_avoidFerries;
        private bool? m_avoidHighways;
        private bool? m_avoidTolls;
        private DrivingOptions m_drivingOptions;
        /// <summary>
        /// Holds a language code derived from a culture, never a free string; it can only be set
        /// through the constructor.
        /// </summary>
        private string m_language;
        private bool? m_optimizeWaypoints;
        private bool? m_provideRouteAlternatives;
        private string m_region;
        private TransitOptions m_transitOptions;
        private EUnitSystem? m_unitSystem;
        private List<DirectionsWaypoint> m_waypoints;

        /// <summary>
        /// Required. The location of the destination. This can be specified as:
        /// </summary>
        public DirectionsPlace Destination { get => m_destination; set => m_destination = value; }
        /// <summary>
        /// Required. The origin of the calculated route.
        /// </summary>
        public DirectionsPlace Origin { get => m_origin; set => m_origin = value; }
        /// <summary>
        /// Required. The travel mode for this specific request.
        /// </summary>
        public ETravelMode TravelMode { get => m_travelMode; set => m_travelMode = value; }
        /// <summary>
        /// Optional.
        /// Indicates that the calculated route(s) should avoid ferries, when possible.
        /// </summary>
        public bool? AvoidFerries { get => m_avoidFerries; set => m_avoidFerries = value; }
        /// <summary>
        /// Optional.
        /// Indicates that the calculated route(s) should avoid highways, when possible.
        /// </summary>
        public bool? AvoidHighways { get => m_avoidHighways; set => m_avoidHighways = value; }
        /// <summary>
        /// Optional.
        /// Indicates that the calculated route(s) should avoid toll roads/bridges, when possible.
        /// </summary>
        public bool? AvoidTolls { get => m_avoidTolls; set => m_avoidTolls = value; }
        /// <summary>
        /// Optional. An object containing additional parameters used when creating driving route requests.
        /// </summary>
        public DrivingOptions DrivingOptions { get => m_drivingOptions; set => m_drivingOptions = value; }
        /// <summary>
        /// Optional. The language code, indicating in which language the results should be returned, 
        /// if possible. Searches are also biased to the selected language; results in the selected 
        /// language may be given a higher ranking.
        /// </summary>
        public string Language { get => m_language; private set => m_language = value; }
        /// <summary>
        /// Optional.
        /// If set to true, the DirectionsService will attempt to re-order the supplied intermediate 
        /// waypoints to minimize overall cost of the route. If waypoints are optimized, inspect 
        /// DirectionsRoute.waypoint_order in the response to determine the new ordering.
        /// </summary>
        public bool? OptimizeWaypoints { get => m_optimizeWaypoints; set => m_optimizeWaypoints = value; }
        /// <summary>
        /// Optional.
        /// If true, instructs the Directions service to provide more than one route alternative in 
        /// the response.
        /// </summary>
        public bool? ProvideRouteAlternatives { get => m_provideRouteAlternatives; set => m_provideRouteAlternatives = value; }
        /// <summary>
        /// Optional.
        /// TIn effect, this parameter acts as a country code to bias the geocoder.
        /// 
        /// The region code, specified as a ccTLD ("top-level domain") two-character value.
        /// This parameter will only influence, not fully restrict, results from the geocoder.
        /// </summary>
        public string Region { get => m_region; set => m_region = value; }
        /// <summary>
        /// Optional.
        /// </summary>
        public TransitOptions TransitOptions { get => m_transitOptions; set => m_transitOptions = value; }
        /// <summary>
        /// Optional.
        /// Specifies the unit system to use when displaying results.
        /// </summary>
        public EUnitSystem? UnitSystem { get => m_unitSystem; set => m_unitSystem = value; }
        /// <summary>
        /// Optional. An array of DirectionsWaypoints. Waypoints alter a route by routing it 
        /// through the specified location(s).
        /// 
        /// A waypoint is specified as an object with several properties:
        /// 
        /// Required. Location (DirectionsPlace) specifies a location. This can be specified as:
        /// A string that will be geocoded, such as "Chicago, IL";
        /// A google.maps.LatLng object;
        /// A google.maps.Place object
        /// 
        /// Optional.
        /// 
        /// StopOver (bool) is a boolean value that indicates that this waypoint is a stop on the route (which will split the 
        /// route into 2 legs at this point). Defaults to false.
        /// </summary>
        public List<DirectionsWaypoint> Waypoints { get => m_waypoints; set => m_waypoints = value; }

        /// <summary>
        /// Only destination, origin and travel mode are taken here; all other options start unset
        /// and are assigned afterwards through their properties. Passing no culture leaves Language
        /// null.
        /// </summary>
        public DirectionsRequest(DirectionsPlace destination, DirectionsPlace origin, ETravelMode travelMode,
            Cultures.ECultureType? preferredCultureInResults = null)
        {
            Destination = destination;
            Origin = origin;
            TravelMode = travelMode;
            // Explicitly resets every optional member to null, making the "unspecified" starting
            // state visible in one place rather than relying on field defaults.
            AvoidFerries = null;
            AvoidHighways = null;
            AvoidTolls = null;
            DrivingOptions = null;
            // Converts the culture enum to its language code only when a culture was given; a null
            // culture keeps Language null instead of producing a code.
            Language = preferredCultureInResults == null ? null : preferredCultureInResults.Value.ToLanguageCode();
            OptimizeWaypoints = null;
            ProvideRouteAlternatives = null;
            Region = null;
            TransitOptions = null;
            UnitSystem = null;
            Waypoints = null;
        }
    }
}
