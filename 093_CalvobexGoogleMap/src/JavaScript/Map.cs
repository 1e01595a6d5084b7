// The page-script layer's runner (not in the repository; written from its callers): fills a script template with
// script values and runs it in the map's WebView2; results come back as JSON text.
using System;
using System.Globalization;
using System.Threading.Tasks;
using System.Web.Script.Serialization;
using Microsoft.Web.WebView2.Wpf;

namespace Calvobex.GoogleMap.JavaScript
{
    internal class Map
    {
        protected readonly WebView2 WebView;

        internal Map(WebView2 webView) { WebView = webView; }

        /// <summary>A value as script text: strings are script already (objects, literals, variable names).</summary>
        internal static string ToScript(object value)
        {
            switch (value)
            {
                case null: return "null";
                case string text: return text;
                case bool flag: return flag ? "true" : "false";
                case Enum item: return Convert.ToInt32(item).ToString(CultureInfo.InvariantCulture);
                case IFormattable number: return number.ToString(null, CultureInfo.InvariantCulture);
                default: return new JavaScriptSerializer().Serialize(value);
            }
        }

        /// <summary>Runs the template filled with the arguments; returns the script's result as JSON ("null" if none).</summary>
        internal async Task<string> EvaluateScriptAsync(string template, params object[] args)
        {
            // A bare function name ("addHeatmapDataAsync", "window.….setLayerUrl") is called with the arguments as script
            // values (strings quoted); a template ("cgm.x({0}, '{1}')") is filled with them as script text.
            var script = System.Text.RegularExpressions.Regex.IsMatch(template, @"^[A-Za-z_][\w.]*$")
                ? (template.Contains(".") ? template : "cgm." + template) + "(" + string.Join(",", Array.ConvertAll(args ?? new object[0], a => a is string s ? new JavaScriptSerializer().Serialize(s) : ToScript(a))) + ");"
                : args == null || args.Length == 0 ? template : string.Format(CultureInfo.InvariantCulture, template, Array.ConvertAll(args, ToScript));
            if (WebView.CoreWebView2 == null) throw new InvalidOperationException("The map's page is not loaded.");
            return await WebView.Dispatcher.Invoke(() => WebView.ExecuteScriptAsync(script));
        }

        internal Task<string> ExecuteScriptAsync(string template, params object[] args) => EvaluateScriptAsync(template, args);

        // The runner under the names the feature collections call it by: a page function or template and its values.
        internal Task<string> ExecuteFunctionAsync(string function, params object[] args) => EvaluateScriptAsync(function, args);
        internal Task<string> RunScriptAsync(string function, params object[] args) => EvaluateScriptAsync(function, args);
        internal Task<string> ExecuteAsync(string function, params object[] args) => EvaluateScriptAsync(function, args);
        internal Task<string> ExecuteScriptFunctionAsync(string function, params object[] args) => EvaluateScriptAsync(function, args);
        internal Task<string> DoAddFeatureLayerAsync(string layerId, int type) => EvaluateScriptAsync("addFeatureLayer", layerId, type);

        internal async Task<bool> ExecuteScriptBoolAsync(string template, params object[] args) => await EvaluateScriptAsync(template, args) == "true";

        /// <summary>Runs a command of a layer's object on the page: {0} is that object (cgm.layer(id)), {1}… the arguments.</summary>
        internal Task<string> ExecGMapCommandAsync(string command, string layerId, params object[] args)
        {
            var all = new object[(args?.Length ?? 0) + 1];
            all[0] = "cgm.layer(" + new JavaScriptSerializer().Serialize(layerId) + ")";
            args?.CopyTo(all, 1);
            return EvaluateScriptAsync(command, all);
        }

        /// <summary>Calls the page's function of the map object "cgm" (a service call: the request and a callback slot).</summary>
        internal Task<string> InvokeAsync(string function, object[] args) => SendMessageAsync(function, args);

        /// <summary>Calls the page's function of the map object "cgm" with the arguments, e.g. SendMessageAsync("beginX", new object[] { request }).</summary>
        internal Task<string> SendMessageAsync(string function, object[] args) =>
            EvaluateScriptAsync("cgm." + function + "(" + string.Join(",", Array.ConvertAll(args ?? new object[0], ToScript)) + ");");

        /// <summary>Runs a service call of the page's map object ("Name({0},…)") and reads its number.</summary>
        internal async Task<double> RequestNumberAsync(string service, object[] args) =>
            double.Parse(await EvaluateScriptAsync("cgm." + service, args), CultureInfo.InvariantCulture);

        internal async Task<bool> RequestBooleanAsync(string service, object[] args) =>
            await EvaluateScriptAsync("cgm." + service, args) == "true";

        internal async Task<GeoData.LatLng> RequestLatLngAsync(string service, object[] args) =>
            ToLatLng(new JavaScriptSerializer().DeserializeObject(await EvaluateScriptAsync("cgm." + service, args)));

        /// <summary>A LatLng from the page's JSON {"lat":…,"lng":…}.</summary>
        internal static GeoData.LatLng ToLatLng(object json)
        {
            var values = (System.Collections.Generic.IDictionary<string, object>)json;
            return new GeoData.LatLng(Convert.ToDouble(values["lat"], CultureInfo.InvariantCulture), Convert.ToDouble(values["lng"], CultureInfo.InvariantCulture));
        }
    }
}
