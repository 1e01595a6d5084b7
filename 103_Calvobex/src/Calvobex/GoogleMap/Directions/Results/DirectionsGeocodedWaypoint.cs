/*
 * Carries one geocoded waypoint as a nullable partial-match flag, a place id string and a list of
 * type strings, all read and written through plain properties.
 */
namespace Calvobex.GoogleMap.Directions.Results {
  public class DirectionsGeocodedWaypoint {
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private bool? partialMatch;
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private string placeId;
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private System.Collections.Generic.List<string> typeCollection;
    public bool? PartialMatch {
      get => this.partialMatch;
      set => this.partialMatch = value;
    }
    public string PlaceId {
      get => this.placeId;
      set => this.placeId = value;
    }
    public System.Collections.Generic.List<string> TypeCollection {
      get => this.typeCollection;
      set => this.typeCollection = value;
    }
    public DirectionsGeocodedWaypoint() {
      this.PartialMatch = null;
      this.PlaceId = null;
      // Every member starts null, so callers must null-check TypeCollection before iterating it.
      this.TypeCollection = null;
    }
  }
}
