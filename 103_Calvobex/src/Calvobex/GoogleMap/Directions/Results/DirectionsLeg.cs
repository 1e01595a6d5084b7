/*
 * Describes one leg of a route: optional arrival and departure times, distance, duration with and
 * without traffic, start and end as both address text and LatLng, its steps and its via waypoints.
 * Every property is a plain get/set over a backing field, so the class keeps no invariant between
 * them; StartAddress and StartLocation can disagree, for instance, and any list can be null.
 */
namespace Calvobex.GoogleMap.Directions.Results {
  public class DirectionsLeg {
    /// <summary>
    /// DebuggerBrowsable(Never) hides each backing field from the debugger's variable windows, so
    /// only the matching property shows there.
    /// </summary>
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private DirectionsDateTime arrivalTime;
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private DirectionsDateTime departureTime;
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private Distance distance;
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private Duration duration;
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private Duration durationInTraffic;
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private string endAddress;
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private Calvobex.GoogleMap.GeoData.LatLng endLocation;
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private string startAddress;
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private Calvobex.GoogleMap.GeoData.LatLng startLocation;
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private System.Collections.Generic.List<DirectionsStep> stepCollection;
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private System.Collections.Generic.List<Calvobex.GoogleMap.GeoData.LatLng> viaWayPointCollection;
    public DirectionsDateTime ArrivalTime {
      get => this.arrivalTime;
      set => this.arrivalTime = value;
    }
    public DirectionsDateTime DepartureTime {
      get => this.departureTime;
      set => this.departureTime = value;
    }
    public Distance Distance {
      get => this.distance;
      set => this.distance = value;
    }
    public Duration Duration {
      get => this.duration;
      set => this.duration = value;
    }
    public Duration DurationInTraffic {
      get => this.durationInTraffic;
      set => this.durationInTraffic = value;
    }
    public string EndAddress {
      get => this.endAddress;
      set => this.endAddress = value;
    }
    public Calvobex.GoogleMap.GeoData.LatLng EndLocation {
      get => this.endLocation;
      set => this.endLocation = value;
    }
    public string StartAddress {
      get => this.startAddress;
      set => this.startAddress = value;
    }
    public Calvobex.GoogleMap.GeoData.LatLng StartLocation {
      get => this.startLocation;
      set => this.startLocation = value;
    }
    public System.Collections.Generic.List<DirectionsStep> StepCollection {
      get => this.stepCollection;
      set => this.stepCollection = value;
    }
    public System.Collections.Generic.List<Calvobex.GoogleMap.GeoData.LatLng> ViaWayPointCollection {
      get => this.viaWayPointCollection;
      set => this.viaWayPointCollection = value;
    }
  }
}
