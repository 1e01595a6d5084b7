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
            var script = args == null || args.Length == 0 ? template : string.Format(CultureInfo.InvariantCulture, template, Array.ConvertAll(args, ToScript));
            if (WebView.CoreWebView2 == null) throw new InvalidOperationException("The map's page is not loaded.");
            return await WebView.Dispatcher.Invoke(() => WebView.ExecuteScriptAsync(script));
        }
    }
}
