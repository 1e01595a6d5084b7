/*
 * Pushes map settings from WPF into the page hosted in WebView2 by building JavaScript call
 * strings and running them with ExecuteScriptAsync. Each script-based method first calls
 * EnsureInitialize, then runs the script through Dispatcher.Invoke on the UI thread, and awaits
 * the task that comes back, so the caller resumes only after the script has finished. Arguments
 * become JavaScript literals: bools are lowercased, strings are JSON-serialized, and doubles use
 * invariant culture. Some setters also copy the new value into PropMap after the script returns.
 * The width and height setters only resize the WPF elements.
 */
using System;
using System.Globalization;
using System.Net.Http;
using System.Threading.Tasks;
using System.Web.Script.Serialization;
using System.Windows;
using System.Windows.Controls;
using Calvobex.GoogleMap.Data;
using Calvobex.GoogleMap.Events;
using Calvobex.GoogleMap.Exceptions;
using Calvobex.GoogleMap.FeatureLayers;
using Calvobex.GoogleMap.Features;
using Calvobex.GoogleMap.Features.Collections;
using Calvobex.GoogleMap.Helpers;
using Microsoft.Web.WebView2.Wpf;

namespace Calvobex.GoogleMap
{
    /// <summary>
    /// Map.xaml etkileşim mantığı
    /// </summary>
    public partial class Map : System.Windows.Controls.UserControl, System.Windows.Markup.IComponentConnector
    {
        public async Task StreetViewPopUp(bool open)
        {
            this.EnsureInitialize();
            // bool.ToString() gives "True" or "False", which are not JavaScript literals, so they
            // are lowercased. For example, open = true produces streetViewPopUp(true).
            await this.Dispatcher.Invoke<Task<string>>(async () => await this._webView2.ExecuteScriptAsync(string.Format("streetViewPopUp({0})", open.ToString().ToLowerInvariant())));
        }

        public async Task SetMapTypeControl(bool allowBasicMaps, bool allowExtraMaps)
        {
            this.EnsureInitialize();
            // Both flags go into one call in parameter order. For example, (true, false) produces
            // setMapTypeControl(true,false).
            await this.Dispatcher.Invoke<Task<string>>(async () => await this._webView2.ExecuteScriptAsync(string.Format("setMapTypeControl({0},{1})", allowBasicMaps.ToString().ToLowerInvariant(), allowExtraMaps.ToString().ToLowerInvariant())));
        }

        public async Task SetPanControl(bool allowPan)
        {
            this.EnsureInitialize();
            await this.Dispatcher.Invoke<Task<string>>(async () => await this._webView2.ExecuteScriptAsync(string.Format("setPanControl({0})", allowPan.ToString().ToLowerInvariant())));
        }

        public async Task SetZoomControl(bool allowZoom)
        {
            this.EnsureInitialize();
            await this.Dispatcher.Invoke<Task<string>>(async () => await this._webView2.ExecuteScriptAsync(string.Format("setZoomControl({0})", allowZoom.ToString().ToLowerInvariant())));
        }

        public async Task SetScaleControl(bool allowScale)
        {
            this.EnsureInitialize();
            await this.Dispatcher.Invoke<Task<string>>(async () => await this._webView2.ExecuteScriptAsync(string.Format("setScaleControl({0})", allowScale.ToString().ToLowerInvariant())));
        }

        public async Task SetStreetViewControl(bool allowScale)
        {
            this.EnsureInitialize();
            // The script name is sent exactly as written here, so it must match the function name
            // defined in the page.
            await this.Dispatcher.Invoke<Task<string>>(async () => await this._webView2.ExecuteScriptAsync(string.Format("setStrettViewControl({0})", allowScale.ToString().ToLowerInvariant())));
        }

        public async Task SetRotateControl(bool allowRotate)
        {
            this.EnsureInitialize();
            await this.Dispatcher.Invoke<Task<string>>(async () => await this._webView2.ExecuteScriptAsync(string.Format("setRotateControl({0})", allowRotate.ToString().ToLowerInvariant())));
        }

        public async Task SetFullScreenControl(bool allowFullScreen)
        {
            this.EnsureInitialize();
            await this.Dispatcher.Invoke<Task<string>>(async () => await this._webView2.ExecuteScriptAsync(string.Format("setFullScreenControl({0})", allowFullScreen.ToString().ToLowerInvariant())));
        }

        public async Task SetMapId(string value)
        {
            this.EnsureInitialize();
            // Serializing produces a quoted, escaped string literal, so quotes or backslashes in
            // value cannot break the call. A null value is sent as the literal null.
            await this.Dispatcher.Invoke<Task<string>>(async () => await this._webView2.ExecuteScriptAsync("setMapId(" + new JavaScriptSerializer().Serialize(value) + ")"));
        }

        public async Task SetMapColorScheme(string value)
        {
            this.EnsureInitialize();
            await this.Dispatcher.Invoke<Task<string>>(async () => await this._webView2.ExecuteScriptAsync("setMapColorScheme(" + new JavaScriptSerializer().Serialize(value) + ")"));
        }

        public async Task SetDraggable(bool draggable)
        {
            this.EnsureInitialize();
            await this.Dispatcher.Invoke<Task>(async () => await this._webView2.ExecuteScriptAsync(string.Format("setDraggable({0})", draggable.ToString().ToLowerInvariant())));
            // PropMap is updated only after the script has completed. If ExecuteScriptAsync
            // throws, the cached value stays as it was.
            this.PropMap.Draggable = new bool?(draggable);
        }

        public async Task SetMapTypeId(MapTypeId value)
        {
            this.EnsureInitialize();
            // The "G" format gives the enum member name, which is then wrapped in single quotes.
            // This assumes the page accepts that exact spelling.
            string mapType = value.ToString("G");
            await this.Dispatcher.Invoke<Task>(async () => await this._webView2.ExecuteScriptAsync(string.Format("setMapTypeId('{0}')", mapType)));
            this.PropMap.MapTypeId = new MapTypeId?(value);
        }

        public async Task SetAltitude(double value)
        {
            this.EnsureInitialize();
            // The script runs only when the WebView2 Source has a non-empty string form. Otherwise
            // ThrowWebView2SourceInitException is called.
            if (!string.IsNullOrEmpty(this._webView2.Source.ToString()))
            {
                // createSphericalArc always takes an (altitude, radius) pair, so the radius is
                // taken from the current Radius property. Invariant culture keeps the decimal
                // point: under tr-TR, 41.5 would format as "41,5" and be read as two separate
                // arguments.
                await this.Dispatcher.Invoke<Task<string>>(async () => await this._webView2.ExecuteScriptAsync(string.Format(CultureInfo.InvariantCulture, "createSphericalArc({0},{1});", value, this.Radius)));
            }
            else
            {
                this.ThrowWebView2SourceInitException();
            }
        }

        public async Task SetRotate3D(double value)
        {
            this.EnsureInitialize();
            await this.Dispatcher.Invoke<Task<string>>(async () => await this._webView2.ExecuteScriptAsync(string.Format(CultureInfo.InvariantCulture, "setMapRotate3D({0});", value)));
        }

        public async Task SetRadius(double value)
        {
            this.EnsureInitialize();
            // This mirrors SetAltitude. The new radius is paired with the current Altitude
            // property, so both values are resent together.
            await this.Dispatcher.Invoke<Task<string>>(async () => await this._webView2.ExecuteScriptAsync(string.Format(CultureInfo.InvariantCulture, "createSphericalArc({0},{1});", this.Altitude, value)));
        }

        public async Task SetMapCenter(double latitude, double longitude)
        {
            this.EnsureInitialize();
            await this.Dispatcher.Invoke<Task>(async () => await this._webView2.ExecuteScriptAsync(string.Format(CultureInfo.InvariantCulture, "setMapCenter({0},{1})", latitude, longitude)));
            // The cached center is replaced with a new MapLocation rather than being changed in
            // place.
            PropMap.Center = new Calvobex.GoogleMap.Models.Wpf.MapLocation{ Lat = latitude, Lng = longitude };
        }

        public async Task SetWydth(double value)
        {
            // Task.Delay(0) completes at once, so this method runs synchronously. It sets
            // dependency properties without going through the Dispatcher, so it must be called on
            // the UI thread.
            await Task.Delay(0);
            this.Width = value;
            // The WebView2 is resized along with the control, so the hosted page follows the new
            // width.
            this._webView2.Width = value;
        }

        public async Task SetHeight(double value)
        {
            await Task.Delay(0);
            this.Height = value;
            this._webView2.Height = value;
        }

        public async Task SetZoom(int value)
        {
            this.EnsureInitialize();
            // An int's default format has no decimal part, so no culture is passed here.
            await this.Dispatcher.Invoke<Task>(async () => await this._webView2.ExecuteScriptAsync(string.Format("setMapZoom({0});", value)));
            this.PropMap.Zoom = new int?(value);
        }

        public async Task SetMapCenter(MapLocationModel value)
        {
            this.EnsureInitialize();
            // Reads Lat and Lng from the model and formats them the same way as the two-double
            // overload.
            await this.Dispatcher.Invoke<Task<string>>(async () => await this._webView2.ExecuteScriptAsync(string.Format(CultureInfo.InvariantCulture, "setMapCenter({0},{1})", value.Lat, value.Lng)));
            this.PropMap.Center = new Calvobex.GoogleMap.Models.Wpf.MapLocation
            {
                Lat = value.Lat,
                Lng = value.Lng
            };
        }
    }
}
