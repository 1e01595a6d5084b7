namespace Calvobex.GoogleMap.Directions.Results {
  public class DirectionsRoute {
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private Calvobex.GoogleMap.GeoData.LatLngBounds bounds;
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private string copyrights;
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private TransitFare fare;
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private System.Collections.Generic.List<DirectionsLeg> legCollection;
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private System.Collections.Generic.List<Calvobex.GoogleMap.GeoData.LatLng> overviewPathCollection;
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private string overviewPolyline;
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private System.Collections.Generic.List<string> warningCollection;
    /// <summary>
    /// Holds plain ints with no range or duplicate check, so values are stored exactly as assigned.
    /// </summary>
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private System.Collections.Generic.List<int> waypointOrderCollection;
    public Calvobex.GoogleMap.GeoData.LatLngBounds Bounds {
      get => this.bounds;
      set => this.bounds = value;
    }
    public string Copyrights {
      get => this.copyrights;
      set => this.copyrights = value;
    }
    public TransitFare Fare {
      get => this.fare;
      set => this.fare = value;
    }
    public System.Collections.Generic.List<DirectionsLeg> LegCollection {
      get => this.legCollection;
      set => this.legCollection = value;
    }
    public System.Collections.Generic.List<Calvobex.GoogleMap.GeoData.LatLng> OverviewPathCollection {
      get => this.overviewPathCollection;
      set => this.overviewPathCollection = value;
    }
    public string OverviewPolyline {
      get => this.overviewPolyline;
      set => this.overviewPolyline = value;
    }
    public System.Collections.Generic.List<string> WarningCollection {
      get => this.warningCollection;
      set => this.warningCollection = value;
    }
    public System.Collections.Generic.List<int> WaypointOrderCollection {
      get => this.waypointOrderCollection;
      set => this.waypointOrderCollection = value;
    }
  }
}
