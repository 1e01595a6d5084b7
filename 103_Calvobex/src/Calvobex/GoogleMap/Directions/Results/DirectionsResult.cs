/*
 * Top-level result holding two lists, geocoded waypoints and routes; each DirectionsRoute in turn
 * holds legs, and each DirectionsLeg holds steps.
 */
namespace Calvobex.GoogleMap.Directions.Results {
  public class DirectionsResult {
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private System.Collections.Generic.List<DirectionsGeocodedWaypoint> geocodedWaypointsCollection;
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private System.Collections.Generic.List<DirectionsRoute> routeCollection;
    public System.Collections.Generic.List<DirectionsGeocodedWaypoint> GeocodedWaypointsCollection {
      get => this.geocodedWaypointsCollection;
      set => this.geocodedWaypointsCollection = value;
    }
    public System.Collections.Generic.List<DirectionsRoute> RouteCollection {
      get => this.routeCollection;
      set => this.routeCollection = value;
    }
  }
}
