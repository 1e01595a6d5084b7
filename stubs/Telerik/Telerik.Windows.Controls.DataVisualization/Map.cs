// Stand-in for the commercial Telerik UI for WPF library (assembly Telerik.Windows.Controls.DataVisualization): plain WPF/.NET code, called members only.
// The map keeps its view (center, zoom, provider) and its layers' items; it draws no tiles.
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Globalization;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;

namespace Telerik.Windows.Controls.Map
{
    /// <summary>A point on the earth (degrees).</summary>
    public struct Location
    {
        public Location(double latitude, double longitude) { Latitude = latitude; Longitude = longitude; }
        public double Latitude { get; set; }
        public double Longitude { get; set; }
        public static Location Empty => new Location(double.NaN, double.NaN);
        public bool IsEmpty => double.IsNaN(Latitude) || double.IsNaN(Longitude);
        public override string ToString() => string.Format(CultureInfo.InvariantCulture, "{0},{1}", Latitude, Longitude);
        public static bool operator ==(Location a, Location b) => a.Latitude.Equals(b.Latitude) && a.Longitude.Equals(b.Longitude);
        public static bool operator !=(Location a, Location b) => !(a == b);
        public override bool Equals(object obj) => obj is Location l && l == this;
        public override int GetHashCode() => Latitude.GetHashCode() ^ Longitude.GetHashCode();
    }

    public class LocationCollection : ObservableCollection<Location> { }

    /// <summary>The area between two corners.</summary>
    public struct LocationRect
    {
        public LocationRect(Location northwest, Location southeast) { Northwest = northwest; Southeast = southeast; }
        public LocationRect(double north, double west, double south, double east) : this(new Location(north, west), new Location(south, east)) { }
        public Location Northwest { get; set; }
        public Location Southeast { get; set; }
        public Location Center => new Location((Northwest.Latitude + Southeast.Latitude) / 2, (Northwest.Longitude + Southeast.Longitude) / 2);
        /// <summary>The map the zoom level is meant for.</summary>
        public RadMap MapControl { get; set; }
        /// <summary>The zoom level at which the rectangle fills the map (as RadMap.SetView computes it).</summary>
        public int ZoomLevel
        {
            get
            {
                var span = Math.Max(Math.Abs(Northwest.Longitude - Southeast.Longitude), Math.Abs(Northwest.Latitude - Southeast.Latitude));
                return span <= 0 ? 18 : (int)Math.Floor(Math.Log(360.0 / span, 2));
            }
        }
        /// <summary>The smallest rectangle around the locations.</summary>
        public static LocationRect Create(IEnumerable<Location> locations)
        {
            var l = locations.ToList();
            return new LocationRect(l.Max(x => x.Latitude), l.Min(x => x.Longitude), l.Min(x => x.Latitude), l.Max(x => x.Longitude));
        }
    }

    public abstract class MapProviderBase : DependencyObject { }
    public class OpenStreetMapProvider : MapProviderBase { public string APIKey { get; set; } public string StandardModeUserAgent { get; set; } }
    public enum MapMode { Road, Aerial, AerialOnDemand, CanvasDark, CanvasLight, CanvasGray }
    public enum ArcGisMapMode { Aerial, Street, Topographic, Terrain, Physical, Shaded }

    public class ArcGisMapProvider : MapProviderBase { public ArcGisMapMode Mode { get; set; } }

    public class BingRestSearchLocationRequest
    {
        public string Query { get; set; }
        public System.Globalization.CultureInfo Culture { get; set; }
    }

    public class BingRestSearchLocationCompletedEventArgs : EventArgs
    {
        public IList<object> Locations { get; } = new List<object>();
    }

    public class BingRestSearchLocationErrorEventArgs : EventArgs
    {
        public BingRestSearchLocationErrorEventArgs(Exception error) { Error = error; }
        public Exception Error { get; }
    }

    /// <summary>
    /// Bing Maps (REST). The map service is a signed-in web service that is not rebuilt here: a location search always ends in
    /// SearchLocationError.
    /// </summary>
    public class BingRestMapProvider : MapProviderBase
    {
        public BingRestMapProvider() { }
        public BingRestMapProvider(MapMode mode, bool labelVisible, string key) { Mode = mode; IsLabelVisible = labelVisible; ApplicationId = key; }
        public string ApplicationId { get; set; }
        public MapMode Mode { get; set; }
        public bool IsLabelVisible { get; set; }
        public bool IsTileCachingEnabled { get; set; }

        public event EventHandler<BingRestSearchLocationCompletedEventArgs> SearchLocationCompleted;
        public event EventHandler<BingRestSearchLocationErrorEventArgs> SearchLocationError;

        public void SearchLocationAsync(BingRestSearchLocationRequest request)
            => SearchLocationError?.Invoke(this, new BingRestSearchLocationErrorEventArgs(new InvalidOperationException("Der Kartendienst (Bing Maps) ist hier nicht verfügbar.")));

        public event EventHandler<BingRestRoutingCompletedEventArgs> CalculateRouteCompleted;
        public event EventHandler<BingRestCalculateRouteErrorEventArgs> CalculateRouteError;

        /// <summary>
        /// Like the location search, this raises its error event before returning and never raises
        /// the completed event, unlike Telerik, which sends the request to the Bing Maps REST
        /// service and raises one of the two events when the answer comes back.
        /// </summary>
        public void CalculateRouteAsync(BingRestRouteRequest request)
            => CalculateRouteError?.Invoke(this, new BingRestCalculateRouteErrorEventArgs(new InvalidOperationException("Der Kartendienst (Bing Maps) ist hier nicht verfügbar.")));
    }

    public enum BingRestRouteAttributes { ExcludeItinerary, RoutePath, All }
    public enum BingRestRouteOptimization { Distance, Time, TimeWithTraffic }
    public class BingRestRouteOptions { public BingRestRouteAttributes RouteAttributes { get; set; } public BingRestRouteOptimization Optimization { get; set; } }

    public class BingRestRouteRequest
    {
        public List<string> Waypoints { get; } = new List<string>();
        public BingRestRouteOptions Options { get; } = new BingRestRouteOptions();
        public System.Globalization.CultureInfo Culture { get; set; }
    }

    public class BingRestRoutingCompletedEventArgs : EventArgs { public Telerik.Windows.Controls.DataVisualization.Map.BingRest.Route Route { get; set; } }

    public class BingRestCalculateRouteErrorEventArgs : EventArgs
    {
        public BingRestCalculateRouteErrorEventArgs(Exception error) { Error = error; }
        public Exception Error { get; }
    }

    public enum DataMember { Location, Latitude, Longitude, ZoomRange, ZoomLevel, BaseZoomLevel, MinScale, MaxScale }

    /// <summary>Which member of an item gives its place on the layer.</summary>
    public class DataMapping
    {
        public DataMapping(string fieldName, DataMember member) { FieldName = fieldName; DataMember = member; }
        public string FieldName { get; }
        public DataMember DataMember { get; }
    }

    public class DataMappingCollection : ObservableCollection<DataMapping> { }

    /// <summary>Layer of map items (each item may carry its Location as an attached value).</summary>
    public class InformationLayer : ItemsControl
    {
        public DataMappingCollection DataMappings { get; } = new DataMappingCollection();

        /// <summary>The smallest rectangle around the items (locations, or elements placed by MapLayer.Location).</summary>
        public LocationRect GetBestView(IEnumerable<object> items) =>
            LocationRect.Create(items.Select(i => i is Location l ? l : MapLayer.GetLocation((DependencyObject)i)));
    }
    public class VisualizationLayer : ItemsControl { }

    public static class MapLayer
    {
        public static readonly DependencyProperty LocationProperty = DependencyProperty.RegisterAttached("Location", typeof(Location), typeof(MapLayer), new PropertyMetadata(Location.Empty));
        public static Location GetLocation(DependencyObject d) => (Location)d.GetValue(LocationProperty);
        public static void SetLocation(DependencyObject d, Location value) => d.SetValue(LocationProperty, value);
    }

    public class MapPinPoint : ContentControl
    {
        public string Text { get => Content as string; set => Content = value; }
        public ImageSource ImageSource { get; set; }
        public Location Location { get => MapLayer.GetLocation(this); set => MapLayer.SetLocation(this, value); }
    }

    public class MapShape : ContentControl
    {
        public Brush Fill { get; set; }
        public Brush Stroke { get; set; }
        public double StrokeThickness { get; set; }
    }

    public class MapLine : MapShape { public Location Point1 { get; set; } public Location Point2 { get; set; } }
    public class MapPolyline : MapShape { public LocationCollection Points { get; set; } = new LocationCollection(); }
    public class MapPolygon : MapShape { public LocationCollection Points { get; set; } = new LocationCollection(); }

    public class MapShapeData : DependencyObject
    {
        public MapShapeFill ShapeFill { get; set; }
        public object ExtendedData { get; set; }
    }

    public class MapShapeFill { public Brush Fill { get; set; } public Brush Stroke { get; set; } public double StrokeThickness { get; set; } }
    public class PolylineData : MapShapeData { public LocationCollection Points { get; set; } = new LocationCollection(); }
    public class PolygonData : MapShapeData { public LocationCollection Points { get; set; } = new LocationCollection(); }
}

namespace Telerik.Windows.Controls
{
    using Telerik.Windows.Controls.Map;

    public enum MapLayoutMode { Normal, OptimizeView }

    /// <summary>Map: its layers are its items; Center / ZoomLevel / SetView set the view.</summary>
    public class RadMap : ItemsControl
    {
        public static readonly DependencyProperty CenterProperty = DependencyProperty.Register(nameof(Center), typeof(Location), typeof(RadMap),
            new FrameworkPropertyMetadata(new Location(0, 0), FrameworkPropertyMetadataOptions.BindsTwoWayByDefault));
        public Location Center { get => (Location)GetValue(CenterProperty); set => SetValue(CenterProperty, value); }

        public static readonly DependencyProperty ZoomLevelProperty = DependencyProperty.Register(nameof(ZoomLevel), typeof(int), typeof(RadMap),
            new FrameworkPropertyMetadata(1, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, null, (d, v) => Math.Max(1, Math.Min(20, (int)v))));
        public int ZoomLevel { get => (int)GetValue(ZoomLevelProperty); set => SetValue(ZoomLevelProperty, value); }

        public static readonly DependencyProperty ProviderProperty = DependencyProperty.Register(nameof(Provider), typeof(MapProviderBase), typeof(RadMap));
        public MapProviderBase Provider { get => (MapProviderBase)GetValue(ProviderProperty); set => SetValue(ProviderProperty, value); }

        /// <summary>
        /// Only stored; SetView and the layers do not read it.
        /// </summary>
        public MapLayoutMode LayoutMode { get; set; }

        /// <summary>Centers the map on the rectangle and zooms so that it fits (about 360° / 2^zoom per tile width).</summary>
        public void SetView(LocationRect rect)
        {
            Center = rect.Center;
            ZoomLevel = rect.ZoomLevel;
        }
    }
}

namespace Telerik.Windows.Controls.DataVisualization.Map.BingRest
{
    /// <summary>A search result: its bounding box (south, west, north, east).</summary>
    public class Resource
    {
        public double[] BoundingBox { get; set; }
        public string Name { get; set; }
    }

    public class Route
    {
        public double TravelDistance { get; set; }
        public double TravelDuration { get; set; }
        public RoutePath RoutePath { get; } = new RoutePath();
        public double[] BoundingBox { get; set; }
    }

    public class RoutePath { public Line Line { get; } = new Line(); }
    public class Line { public System.Collections.Generic.List<double[]> Coordinates { get; } = new System.Collections.Generic.List<double[]>(); }
}
