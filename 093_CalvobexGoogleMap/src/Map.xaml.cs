/*
 * Wraps the Google Maps page hosted in a WebView2 control: each public method builds a JavaScript
 * call, runs it in the page, and for queries turns the returned text into a .NET value.
 * GetMapImageAsync combines several of these queries with the feature layer state into a JSON
 * request and decodes the returned image. The load and initialization handlers pick which page to
 * show and hook the page's messages and navigation events to this control. The other methods need
 * the page loaded, because they call functions defined in its script.
 */
using Calvobex.GoogleMap.Data;
using Calvobex.GoogleMap.Events;
using Calvobex.GoogleMap.Features.Collections.MarkerCollections;
using Calvobex.GoogleMap.Features.Markers;
using Calvobex.GoogleMap.FeatureLayers;
using Calvobex.GoogleMap.GeoData;
using Microsoft.Web.WebView2.Core;
using System;
using System.Globalization;
using System.IO;
using System.Net.Http;
using System.Text;
using System.Threading.Tasks;
using System.Web.Script.Serialization;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media.Imaging;

namespace Calvobex.GoogleMap
{
    /// <summary>
    /// Interaction logic for Map.xaml
    /// </summary>
    public partial class Map : UserControl
    {
        public async Task<bool> Get45DegreeImageryEnableAsync()
        {
            // Only the exact text "true" counts as enabled, so "false", "null" or any other result
            // returns false.
            var result = await _webView.ExecuteScriptWithResultAsync("getAt45DegreeImageryEnable();");

            if (result == "true")
            {
                return true;
            }

            return false;
        }

        public async Task Set45DegreeImageryEnableAsync(bool enable)
        {
            // A C# bool formats as "True" or "False", which JavaScript does not accept as a
            // literal, so the lowercase text is chosen by hand.
            string enableValue = enable ? "true" : "false";
            await _webView.ExecuteScriptAsync($"setAt45DegreeImageryEnable({enableValue});");
        }

        private async Task ClearMapDataAsync()
        {
            // Each clear is awaited before the next starts, so the layers, routes and data
            // features are removed one after another in this order.
            await FeatureLayerCollection.RemoveAllAsync();
            await KmlLayerCollection.RemoveAllLayersAsync();

            // Remove directions service
            await DirectionsService.RemoveAllAutoDisplayRoutesAsync();
            await DataService.RemoveAllFeaturesAsync();
        }

        // 重置地图，清空FeatureLayerCollection、KmlLayerCollection、AutoDisplayDirectionRoutes
        public async Task StartOverAsync()
        {
            await ClearMapDataAsync();
        }

        public async Task<LatLng> ConvertPointToLatLngAsync(double x, double y)
        {
            // Invariant formatting keeps a dot as the decimal mark, so 1.5 stays "1.5" and not
            // "1,5", which would split it into two script arguments.
            string result = await _webView.ExecuteScriptWithResultAsync(FormattableString.Invariant($"convertPointToLatLng({x}, {y});"));

            return new JavaScriptSerializer().Deserialize<LatLng>(result);
        }

        public async Task<System.Windows.Point> ConvertLatLngToPointAsync(double lat, double lng)
        {
            string result = await _webView.ExecuteScriptWithResultAsync(FormattableString.Invariant($"convertLatLngToPoint({lat}, {lng});"));

            return new JavaScriptSerializer().Deserialize<System.Windows.Point>(result);
        }

        public async Task FitBoundsAsync(LatLngBounds bounds)
        {
            // The bounds JSON is put straight into the script as a JavaScript object literal.
            await _webView.ExecuteScriptAsync($"fitBounds({bounds.ToJson()});");
        }

        public async Task PanToBoundsAsync(LatLngBounds bounds)
        {
            await _webView.ExecuteScriptAsync($"panToBounds({bounds.ToJson()});");
        }

        public async Task PanToAsync(LatLng location)
        {
            await _webView.ExecuteScriptAsync($"panTo({location.ToJson()});");
        }

        public async Task<BitmapImage> GetMapImageAsync()
        {
            var httpClient = new HttpClient();
            httpClient.DefaultRequestHeaders.Add("Accept", "image/png");
            httpClient.DefaultRequestHeaders.Add("User-Agent", "Mozilla");
            httpClient.DefaultRequestHeaders.Accept.Clear();
            // Clear drops every header added above, so the request sends only the Accept header
            // added on the next line.
            httpClient.DefaultRequestHeaders.Clear();
            httpClient.DefaultRequestHeaders.Add("Accept", "image/png");

            var mapBounds = MapBounds;
            // Latitude comes from Top or Bottom and longitude from Left or Right, giving the
            // screen points of two opposite corners.
            var mapBoundsLeftTopPoint = await ConvertLatLngToPointAsync(mapBounds.Top, mapBounds.Left);
            var mapBoundsRightBottomPoint = await ConvertLatLngToPointAsync(mapBounds.Bottom, mapBounds.Right);
            var northEast = MapBounds.NorthEast;
            var southWest = MapBounds.SouthWest;
            var centerStr = Center.Lat.ToString(CultureInfo.InvariantCulture) + "," + Center.Lng.ToString(CultureInfo.InvariantCulture);
            // For example, Zoom 12 gives a zoomScale of 6.
            var zoomScale = Zoom * 0.5;
            // Rounding up keeps partial pixels: corner X values of 10.2 and 810.7 give a width of
            // 801.
            var width = (int)Math.Ceiling(mapBoundsRightBottomPoint.X - mapBoundsLeftTopPoint.X);
            var height = (int)Math.Ceiling(mapBoundsRightBottomPoint.Y - mapBoundsLeftTopPoint.Y);
            // The first item holds the processed feature layers and the second holds their
            // visibility flags.
            var retval = FeatureLayerCollection.GetProcessedFeatureLayers();
            var featureLayers = retval.Item1;
            var featureLayersVisibility = retval.Item2;
            var obj = new Obj
            {
                center = centerStr,
                version = 13,
                width = width,
                height = height,
                mapBounds = new double[] { northEast.Lat, northEast.Lng, southWest.Lat, southWest.Lng },
                zoomScale = zoomScale,
                featureLayers = featureLayers.ToArray(),
                layerVisibility = featureLayersVisibility.ToArray()
            };
            var jsonObj = new JavaScriptSerializer().Serialize(obj);
            var content = new StringContent(jsonObj, Encoding.UTF8, "application/json");
            var response = await httpClient.PostAsync("http://mapimage.example/map/map.php", content);
            var resultBase64 = await response.Content.ReadAsStringAsync();
            // The response body must be Base64 text, otherwise FromBase64String throws a
            // FormatException.
            byte[] imageBytes = Convert.FromBase64String(resultBase64);
            System.IO.MemoryStream ms = new System.IO.MemoryStream(imageBytes);
            var bitmapImage = new BitmapImage();

            bitmapImage.BeginInit();
            // The memory stream stays open because the image reads from it.
            bitmapImage.StreamSource = ms;
            bitmapImage.EndInit();

            return bitmapImage;
        }

        private void OnMapLoaded(object sender, RoutedEventArgs e)
        {
            // A page file found at MapPath takes precedence, and the built-in container HTML is
            // loaded only when that file does not exist.
            if (File.Exists(MapPath))
            {
                _webView.CoreWebView2.Navigate(MapPath);
            }
            else
            {
                _webView.NavigateToString(GoogleMapsResource.GoogleMapsContainerHtml);
            }
        }

        private void OnCoreWebInitializationCompleted(object sender, CoreWebView2InitializationCompletedEventArgs e)
        {
            // Removing the handler before adding it means it is attached once, even if
            // initialization completes more than once.
            FeatureLayerCollection.FeatureLayers.CollectionChanged -= FeatureLayers_CollectionChanged;
            FeatureLayerCollection.FeatureLayers.CollectionChanged += FeatureLayers_CollectionChanged;
            _webView.AddBasicAuthenticationRequested(_authenticationCredentials);

            _webView.DOMContentLoadedEvent += OnDOMContentLoaded;
            _webView.WebMessageReceived += OnWebMessageReceived;
            _webView.NavigationCompletedEvent += OnNavigationCompleted;
        }
    }
}
