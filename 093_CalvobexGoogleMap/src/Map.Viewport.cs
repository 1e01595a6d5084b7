/*
 * Converts between geographic coordinates and map pixel positions, and moves the map's viewport,
 * by running JavaScript in the hosted web view. Each public method first calls WaitUtilMapLoaded.
 * The coordinate methods build an inline script and parse the space-separated string it returns.
 * The viewport methods pass a stored script and its arguments to scriptRunner. The inline scripts
 * use the page's overlayView.p_op projection.
 */
using System;
using System.Globalization;
using System.Threading.Tasks;
using System.Web.Script.Serialization;
using System.Windows;
using System.Windows.Controls;
using Calvobex.GoogleMap.GeoData;

namespace Calvobex.GoogleMap
{
    public partial class Map : UserControl
    {
        public async Task<Point> PointFromScreen(double lat, double lon)
        {
            WaitUtilMapLoaded();

            // Invariant formatting writes decimals with periods, so the numbers are valid
            // JavaScript literals in any culture. Only the final value of h is returned, holding
            // the div pixel x and y of the given LatLng.
            var script = FormattableString.Invariant($@"
var lib2 = await google.maps.importLibrary('core');
var p1used = new lib2.Point({lon}, {lat});
var mappoint = overlayView.p_op.fromDivPixelToLatLng(p1used);
console.log('lat: ' + mappoint.lat() + ', lng: ' + mappoint.lng());
var latLngObj = new google.maps.LatLng({lat}, {lon});  
const point1 = overlayView.p_op.fromLatLngToDivPixel(latLngObj);
var h=point1.x.toString() + ' ' + point1.y.toString();
h;
");
            var t = await this.WebViewHost.ExecuteScriptAsync(script);
            // The script result comes back JSON-encoded, so deserializing removes the quotes:
            // "\"120.5 -34\"" becomes "120.5 -34", which Split() breaks on whitespace into two
            // tokens.
            var t2 = new JavaScriptSerializer().Deserialize<string>(t);
            var sp = t2.Split();
            // JavaScript number strings use periods, so invariant parsing reads them correctly.
            var x = double.Parse(sp[0], CultureInfo.InvariantCulture);
            var y = double.Parse(sp[1], CultureInfo.InvariantCulture);
            return new Point { X = x, Y = y };
        }

        public async Task<LatLng> GeoFromScreen(double screenX, double screenY)
        {
            WaitUtilMapLoaded();


            // The screen position is treated as a div pixel point, and h returns its latitude
            // followed by its longitude.
            var script = FormattableString.Invariant($@"
var lib2 = await google.maps.importLibrary('core');
var p1used = new lib2.Point({screenX}, {screenY});
var mappoint = overlayView.p_op.fromDivPixelToLatLng(p1used);
console.log('lat: ' + mappoint.lat() + ', lng: ' + mappoint.lng());
var latLngObj = new google.maps.LatLng(mappoint.lat(), mappoint.lng());  
const point1 = overlayView.p_op.fromLatLngToDivPixel(latLngObj);
var h=mappoint.lat() + ' ' + mappoint.lng();
h;
");
            var t = await this.WebViewHost.ExecuteScriptAsync(script);
            var t2 = new JavaScriptSerializer().Deserialize<string>(t);
            var sp = t2.Split();
            var x = double.Parse(sp[0], CultureInfo.InvariantCulture);
            var y = double.Parse(sp[1], CultureInfo.InvariantCulture);
            // x holds the script's latitude and y its longitude.
            return new LatLng(x, y);
        }

        public async Task FitBounds(LatLngBounds bounds)
        {
            WaitUtilMapLoaded();

            // The stored script receives the bounds in the order south, west, north, east.
            var args = new object[] { bounds.South, bounds.West, bounds.North, bounds.East };
            await this.scriptRunner.RunAsync(ScriptStore.Get(25849), args);
        }

        public async Task<bool> ZoomIn()
        {
            WaitUtilMapLoaded();

            return await this.scriptRunner.RunForBoolAsync(ScriptStore.Get(26491), Array.Empty<object>());
        }

        public async Task<bool> ZoomOut()
        {
            WaitUtilMapLoaded();

            return await this.scriptRunner.RunForBoolAsync(ScriptStore.Get(25808), Array.Empty<object>());
        }

        public async Task<bool> ResetZoom()
        {
            WaitUtilMapLoaded();

            return await this.scriptRunner.RunForBoolAsync(ScriptStore.Get(25654), Array.Empty<object>());
        }
    }
}
