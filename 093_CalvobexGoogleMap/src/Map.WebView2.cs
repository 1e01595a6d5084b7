// The map's WebView2 host (the page-script layer is not in the repository; written from Map.Core.cs, Map.xaml.cs and
// map.cs): the per-map fields Map.Core.cs sets, the page it loads, the routed events' registration, and the messages the
// page posts, raised as the map's routed events or handed to the waiting requests of Map.Core.cs.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Reflection;
using System.Threading.Tasks;
using System.Web.Script.Serialization;
using System.Windows;
using System.Windows.Controls;
using Calvobex.GoogleMap.Events;
using Calvobex.GoogleMap.Exceptions;
using Calvobex.GoogleMap.GeoData;
using Calvobex.GoogleMap.Geocodings.Results;
using Calvobex.GoogleMap.Internals;
using Microsoft.Web.WebView2.Core;

namespace Calvobex.GoogleMap
{
    public partial class Map : UserControl
    {
        /// <summary>The channel of all maps' requests to their pages (Map.Core.cs: GmapLoaded, ReloadDone).</summary>
        private static readonly GmapGlobal _gmapGlobal;
        /// <summary>Guards the count of maps (_mapCount).</summary>
        private static readonly object _mapCountLock;
        private static int _mapCount;

        private Func<IntPtr> _getWebViewHandle;
        private ThreadUtility _threadUtility;
        private WebViewInvoker _webViewInvoker;
        private EvalScriptProcessor _evalScriptProcessor;
        private MapWebView _webViewHost;
        private readonly ProxyCredentials _authenticationCredentials = new ProxyCredentials();

        /// <summary>The map whose page runs the scripts of values not bound to a map.</summary>
        internal static Map Current { get; private set; }

        /// <summary>A map page on disk that is loaded instead of the built-in one.</summary>
        public string MapPath { get; set; }

        /// <summary>The map's view as the page last reported it.</summary>
        internal LatLng Center { get; private set; } = new LatLng();
        internal double Zoom { get; private set; }
        internal ViewBounds MapBounds { get; private set; } = new ViewBounds(new LatLngBounds());

        private MapWebView _webView => _webViewHost ?? (_webViewHost = new MapWebView(_webView2));

        /// <summary>The request path each waiting handler of OnGmapLoaded was sent with (GmapGlobal.GmapLoaded).</summary>
        private readonly Dictionary<Delegate, string> _requestPaths = new Dictionary<Delegate, string>();

        /// <summary>Ties the handler just subscribed to OnGmapLoaded to the path of its request.</summary>
        internal void AddRequestPath(string path)
        {
            var handlers = OnGmapLoaded.GetInvocationList();
            lock (_requestPaths) _requestPaths[handlers[handlers.Length - 1]] = path;
        }

        internal static async Task<bool> EvaluateJavaScriptAsync(string script)
        {
            var map = Current;
            if (map?._webView2.CoreWebView2 == null) return false;
            await map._webView2.ExecuteScriptAsync(script);
            return true;
        }

        /// <summary>Registers each routed event of map.cs (field XEvent) under its name with the handler type of event X.</summary>
        private static void RegisterRoutedEvents()
        {
            foreach (var field in typeof(Map).GetFields(BindingFlags.Public | BindingFlags.Static))
            {
                if (field.FieldType != typeof(RoutedEvent) || !field.Name.EndsWith("Event")) continue;
                var name = field.Name.Substring(0, field.Name.Length - "Event".Length);
                var handlerType = typeof(Map).GetEvent(name).EventHandlerType;
                field.SetValue(null, EventManager.RegisterRoutedEvent(name, RoutingStrategy.Bubble, handlerType, typeof(Map)));
            }
        }

        /// <summary>The check every service and layer runs before it talks to the page.</summary>
        private void CheckMapInitialized()
        {
            if (!IsMapInitialized) throw new MapNotInitializedException();
        }

        private IntPtr GetWebViewHandle() => _webView2.Handle;

        /// <summary>The same check and runner under the names Map.ViewState.cs uses.</summary>
        private void CheckInitialized() => CheckMapInitialized();
        private WebViewInvoker _jsInvokeHelper => _webViewInvoker;
        private void InnerCheckMapAvailable() => CheckMapInitialized();
        private WebViewInvoker _webService => _webViewInvoker;

        private async void Map_Loaded(object sender, RoutedEventArgs e)
        {
            Current = this;
            // The page is loaded only for a map whose licence and keys Initialize accepted.
            if (!GmapProxy.IsAuthenticated) return;
            await _webView2.EnsureCoreWebView2Async();
            OnMapLoaded(sender, e);
        }

        private void Map_Unloaded(object sender, RoutedEventArgs e)
        {
            if (Current == this) Current = null;
            lock (_mapCountLock) _mapCount -= 1;
        }

        private void Map_ReloadDone(object sender, EventArgs e) => OnMapLoaded(sender, null);

        private void Map_WebView2DownloadSucceeded(object sender, EventArgs e) => Map_Loaded(sender, null);

        private void WebView2_CoreWebView2InitializationCompleted(object sender, CoreWebView2InitializationCompletedEventArgs e)
        {
            if (e.IsSuccess) OnCoreWebInitializationCompleted(sender, e);
            else OnGmapLoadFailed?.Invoke(this, new OnGmapLoadFailedEventArgs(e.InitializationException));
        }

        private void FeatureLayers_CollectionChanged(object sender, System.Collections.Specialized.NotifyCollectionChangedEventArgs e) { }

        private async void OnDOMContentLoaded(object sender, CoreWebView2DOMContentLoadedEventArgs e)
        {
            // The page's scripts are active: the values queued before run now.
            JavaScript.Utility.IsJavaScriptActive = true;
            foreach (var script in JavaScript.Utility.DequeueScripts()) await _webView2.ExecuteScriptAsync(script);
        }

        private async void OnNavigationCompleted(object sender, CoreWebView2NavigationCompletedEventArgs e)
        {
            if (e.IsSuccess) await _webView2.ExecuteScriptAsync("cgm.start(" + new JavaScriptSerializer().Serialize(GmapProxy.PageParameters) + ");");
        }

        /// <summary>
        /// A message of the page: {"type":"MapInitialized"|"MapMouseClick"|…, …} raises the routed event of that name;
        /// {"type":"reply", "value":…} answers the request of Map.Core.cs that waits for it.
        /// </summary>
        private void OnWebMessageReceived(object sender, CoreWebView2WebMessageReceivedEventArgs e)
        {
            var json = e.WebMessageAsJson;
            var message = (IDictionary<string, object>)new JavaScriptSerializer().DeserializeObject(json);
            HandleWebMessage(json, message);
        }

        internal void HandleWebMessage(string json, IDictionary<string, object> message)
        {
            message.TryGetValue("type", out var type);
            ReadView(message);
            RoutedEventArgs args;
            switch (type as string)
            {
                case "reply":
                    // The reply names its request's path: only the first handler waiting for that path gets it.
                    message.TryGetValue("path", out var path);
                    Delegate handler;
                    lock (_requestPaths)
                    {
                        handler = Array.Find(OnGmapLoaded?.GetInvocationList() ?? new Delegate[0], h => _requestPaths.TryGetValue(h, out var p) && p == path as string);
                        if (handler != null) _requestPaths.Remove(handler);
                    }
                    (handler as EventHandler<OnGmapLoadedEventArgs>)?.Invoke(this, new OnGmapLoadedEventArgs(json));
                    return;
                case "MapInitialized":
                    IsMapInitialized = true;
                    args = new MapInitializedRoutedEventArgs(Center, (int)Zoom, MapBounds.Bounds) { RoutedEvent = MapInitializedEvent };
                    break;
                case "MapMouseClick":
                    args = new MapMouseClickRoutedEventArgs((EMouseButtonType)Convert.ToInt32(message["button"]), ReadPoint(message), WebViewInvoker.ToLatLng(message["location"])) { RoutedEvent = MapMouseClickEvent };
                    break;
                case "GeocodingCompleted":
                    var results = new List<GeocoderResult>();
                    if (message.TryGetValue("results", out var text) && text is string s && s.Length > 0) Web.DataSerializer.ReadArray(results, s, 1);
                    args = new GeocodingCompletedRoutedEventArgs((EGeocoderRequestType)Convert.ToInt32(message["requestType"]),
                        (EGeocoderStatus)Enum.Parse(typeof(EGeocoderStatus), (string)message["status"]), results) { RoutedEvent = GeocodingCompletedEvent };
                    break;
                default:
                    return;
            }
            RaiseEvent(args);
        }

        private void ReadView(IDictionary<string, object> message)
        {
            if (message.TryGetValue("center", out var center) && center != null) Center = WebViewInvoker.ToLatLng(center);
            if (message.TryGetValue("zoom", out var zoom) && zoom != null) Zoom = Convert.ToDouble(zoom, CultureInfo.InvariantCulture);
            if (message.TryGetValue("bounds", out var bounds) && bounds != null) MapBounds = new ViewBounds(WebViewInvoker.ToLatLngBounds(bounds));
        }

        private static Point ReadPoint(IDictionary<string, object> message) =>
            new Point(Convert.ToDouble(message["x"], CultureInfo.InvariantCulture), Convert.ToDouble(message["y"], CultureInfo.InvariantCulture));

        /// <summary>The visible area as Map.xaml.cs reads it (edges and corners).</summary>
        internal sealed class ViewBounds
        {
            internal LatLngBounds Bounds { get; }
            internal ViewBounds(LatLngBounds bounds) { Bounds = bounds; }
            internal double Top => Bounds.North;
            internal double Bottom => Bounds.South;
            internal double Left => Bounds.West;
            internal double Right => Bounds.East;
            internal LatLng NorthEast => new LatLng(Bounds.North, Bounds.East);
            internal LatLng SouthWest => new LatLng(Bounds.South, Bounds.West);
        }
    }
}
