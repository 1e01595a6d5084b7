// The map control's host layer (not in the repository; written from Map.Core.cs, Map.xaml.cs and the files beside it):
// the settings of Map.Initialize and its licence check, the request/reply channel between a map and its page, the
// WebView2 the page runs in, and the messages the page posts.
using System;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Net;
using System.Reflection;
using System.Threading.Tasks;
using System.Web.Script.Serialization;
using System.Windows;
using Calvobex.GoogleMap.Cultures;
using Calvobex.GoogleMap.GeoData;
using Calvobex.GoogleMap.Helpers;
using Calvobex.GoogleMap.Wpf.Core;
using Microsoft.Web.WebView2.Core;
using Microsoft.Web.WebView2.Wpf;
using Path = System.IO.Path;

namespace Calvobex.Shared.Proxies
{
    /// <summary>How the map's page reaches the internet.</summary>
    public class ProxySettings
    {
        /// <summary>The system's proxy (as the browser detects it).</summary>
        public static ProxySettings AutoDetect { get; } = new ProxySettings();

        public string Host { get; set; }
        public int Port { get; set; }
        public string UserName { get; set; }
        public string Password { get; set; }

        public IWebProxy ToWebProxy() =>
            string.IsNullOrEmpty(Host) ? WebRequest.DefaultWebProxy
            : new WebProxy(Host, Port) { Credentials = string.IsNullOrEmpty(UserName) ? null : new NetworkCredential(UserName, Password) };
    }
}

namespace Calvobex.GoogleMap
{
    /// <summary>A message the page posted to the map (a reply or an event).</summary>
    internal class OnGmapLoadedEventArgs : EventArgs
    {
        internal string Message { get; }
        internal OnGmapLoadedEventArgs(string message) { Message = message; }
    }

    internal class OnGmapLoadFailedEventArgs : EventArgs
    {
        internal Exception Error { get; }
        internal OnGmapLoadFailedEventArgs(Exception error) { Error = error; }
    }

    /// <summary>Whether a request's reply carries a value (a getter) or only says it is done (a setter).</summary>
    internal enum FeatureFlags { DisableInvokingScript, EnableInvokingScript }

    /// <summary>The channel of the maps' requests: "000_Map/&lt;method&gt;[/args]" sent to the page, which replies with a message.</summary>
    internal sealed class GmapGlobal
    {
        /// <summary>Raised when the pages are to be loaded again (after Initialize).</summary>
        internal event EventHandler ReloadDone;

        internal void GmapLoaded(Map map, WebView2 webView, FeatureFlags flags, string path)
        {
            map.AddRequestPath(path);
            var serializer = new JavaScriptSerializer();
            _ = webView.Dispatcher.Invoke(() => webView.ExecuteScriptAsync(
                "cgm.request(" + serializer.Serialize(path) + "," + (flags == FeatureFlags.EnableInvokingScript ? "true" : "false") + ");"));
        }

        internal void OnReloadDone() => ReloadDone?.Invoke(this, EventArgs.Empty);
    }

    /// <summary>
    /// The map's page-script runner with the readers of the page's replies: {"type":"reply","value":…}; a LatLng comes as
    /// {"lat","lng"}, bounds as {"south","west","north","east"}, numbers as int or double.
    /// </summary>
    internal sealed class WebViewInvoker : Directions.Factory.Javascript
    {
        internal WebViewInvoker(WebView2 webView) : base(webView) { }

        internal WebViewInvoker CalleeMethodGenerator => this;
        internal WebViewInvoker ResultParser => this;
        internal WebViewInvoker DataRetriever => this;

        internal ReplyFlags ParseCSharpMethodFlags(string message) => new ReplyFlags(ResolveWebMessage(message).ContainsKey("value"));

        internal IDictionary<string, object> ResolveWebMessage(string message) =>
            (IDictionary<string, object>)new JavaScriptSerializer().DeserializeObject(message);

        internal bool TryGetFrom001_InvokeCallback(IDictionary<string, object> reply, out object value)
        {
            value = null;
            if (!reply.TryGetValue("value", out var raw)) return false;
            if (raw is IDictionary<string, object> values)
                value = values.ContainsKey("south") ? (object)ToLatLngBounds(values) : ToLatLng(values);
            else if (raw is decimal number) value = (double)number;
            else value = raw;
            return true;
        }

        // A page function's result read as the type the caller wants ("google.maps.getCenter" …).
        internal async Task<bool> InvokeBool(string function) => await EvaluateScriptAsync(function + "()") == "true";
        internal async Task<LatLng> InvokeLatLng(string function) => ToLatLng(new JavaScriptSerializer().DeserializeObject(await EvaluateScriptAsync(function + "()")));
        internal async Task<LatLngBounds> InvokeLatLngBounds(string function) => ToLatLngBounds(new JavaScriptSerializer().DeserializeObject(await EvaluateScriptAsync(function + "()")));
        internal async Task<double?> InvokeNullableDouble(string function)
        {
            var text = await EvaluateScriptAsync(function + "()");
            return text == "null" ? (double?)null : double.Parse(text, CultureInfo.InvariantCulture);
        }

        // A script's result read as the type the caller wants (Map.InnerQueries.cs).
        internal async Task<double?> ExecuteScriptForDoubleAsync(string script) => ParseDouble(await EvaluateScriptAsync(script));
        internal async Task<bool> ExecuteScriptForBooleanAsync(string script) => await EvaluateScriptAsync(script) == "true";
        internal Task<string> ExecuteScriptForStringAsync(string script) => EvaluateScriptAsync(script);
        internal async Task<int> ExecuteScriptForInt32Async(string script) => int.Parse(await EvaluateScriptAsync(script), CultureInfo.InvariantCulture);

        private static double? ParseDouble(string text) =>
            double.TryParse(text, NumberStyles.Float, CultureInfo.InvariantCulture, out var value) ? value : (double?)null;

        internal static LatLngBounds ToLatLngBounds(object json)
        {
            var values = (IDictionary<string, object>)json;
            double Read(string key) => Convert.ToDouble(values[key], CultureInfo.InvariantCulture);
            return new LatLngBounds(Read("south"), Read("west"), Read("north"), Read("east"));
        }

        /// <summary>The runner as the function the KML layers call: a page function and its values.</summary>
        public static implicit operator Func<string, object[], Task<string>>(WebViewInvoker invoker) => invoker.EvaluateScriptAsync;

        internal readonly struct ReplyFlags
        {
            internal bool IncludesRuntimeProperty { get; }
            internal ReplyFlags(bool includesRuntimeProperty) { IncludesRuntimeProperty = includesRuntimeProperty; }
        }
    }

    /// <summary>The map's script processor that Map.Core.cs keeps per map (the scripts queued before the page is ready run
    /// when its DOM is loaded: Map.WebView2.cs, OnDOMContentLoaded).</summary>
    internal sealed class EvalScriptProcessor
    {
        private readonly Map _map;
        internal EvalScriptProcessor(Map map) { _map = map; }
    }

    /// <summary>The WebView2 under the members Map.xaml.cs calls it by.</summary>
    internal sealed class MapWebView
    {
        private readonly WebView2 _webView;
        internal MapWebView(WebView2 webView) { _webView = webView; }

        internal CoreWebView2 CoreWebView2 => _webView.CoreWebView2;
        internal void NavigateToString(string html) => _webView.NavigateToString(html);
        internal Task<string> ExecuteScriptAsync(string script) => _webView.ExecuteScriptAsync(script);
        internal Task<string> ExecuteScriptWithResultAsync(string script) => _webView.ExecuteScriptAsync(script);

        internal event EventHandler<CoreWebView2DOMContentLoadedEventArgs> DOMContentLoadedEvent
        {
            add => _webView.CoreWebView2.DOMContentLoaded += value;
            remove => _webView.CoreWebView2.DOMContentLoaded -= value;
        }

        internal event EventHandler<CoreWebView2NavigationCompletedEventArgs> NavigationCompletedEvent
        {
            add => _webView.NavigationCompleted += value;
            remove => _webView.NavigationCompleted -= value;
        }

        internal event EventHandler<CoreWebView2WebMessageReceivedEventArgs> WebMessageReceived
        {
            add => _webView.WebMessageReceived += value;
            remove => _webView.WebMessageReceived -= value;
        }

        /// <summary>Answers the proxy's login request with the credentials.</summary>
        internal void AddBasicAuthenticationRequested(ProxyCredentials credentials)
        {
            _webView.CoreWebView2.BasicAuthenticationRequested += (sender, e) =>
            {
                if (string.IsNullOrEmpty(credentials.UserName)) return;
                e.Response.UserName = credentials.UserName;
                e.Response.Password = credentials.Password;
            };
        }
    }

    /// <summary>What Map.Initialize hands the licence check and the page.</summary>
    internal sealed class GmapAuthenticationParameters
    {
        public NameValueCollection EnvironmentVariables { get; set; } = new NameValueCollection();
        public string[] MapIds { get; set; } = new string[0];
        public string GoogleMapsParameters { get; set; }
        public string GoogleMapsCustomerId { get; set; }
        public string CultureName { get; set; }

        public ECultureType Culture =>
            Enum.GetValues(typeof(ECultureType)).Cast<ECultureType>().FirstOrDefault(c => c.ToLiteralNotation() == CultureName);

        internal string SaveToJsonString() => new JavaScriptSerializer().Serialize(new
        {
            MapIds, GoogleMapsParameters, GoogleMapsCustomerId, CultureName
        });

        internal static GmapAuthenticationParameters LoadFromJsonString(string json)
        {
            var parameters = new GmapAuthenticationParameters();
            if (string.IsNullOrEmpty(json)) return parameters;
            var values = (IDictionary<string, object>)new JavaScriptSerializer().DeserializeObject(json);
            if (values.TryGetValue("CultureName", out var culture)) parameters.CultureName = culture as string;
            if (values.TryGetValue("GoogleMapsParameters", out var api)) parameters.GoogleMapsParameters = api as string;
            return parameters;
        }
    }

    /// <summary>The Google Maps API's parameters (the key) as the page loads the API with them.</summary>
    internal sealed class GoogleMapApis
    {
        private readonly string _key;
        internal GoogleMapApis(string key) { _key = key; }

        internal string SaveToString(bool forPage) => "key=" + Uri.EscapeDataString(_key);
    }

    /// <summary>The file ".gmapx.config.json" beside the program: {"GoogleApiKey": "…", …} (settings of the last Initialize).</summary>
    internal static class GmapConfigLoader
    {
        internal static string ConfigFile => Path.Combine(AppDomain.CurrentDomain.BaseDirectory, ".gmapx.config.json");

        internal static string LoadJsonString() => File.Exists(ConfigFile) ? File.ReadAllText(ConfigFile) : "";

        internal static bool TryLoadGoogleApiKey(out string key)
        {
            key = null;
            var json = LoadJsonString();
            if (json.Length == 0) return false;
            var values = (IDictionary<string, object>)new JavaScriptSerializer().DeserializeObject(json);
            key = values.TryGetValue("GoogleApiKey", out var value) ? value as string : null;
            return !string.IsNullOrWhiteSpace(key);
        }
    }

    /// <summary>
    /// Map.Initialize's settings for all maps, and its licence check: the maps load their page only when the
    /// licence validator answers Licensed (Wpf/Core/LicenseValidator.cs, against the licence service).
    /// </summary>
    internal static class GmapProxy
    {
        internal static string InstalledPath { get; private set; }
        internal static IWebProxy WebProxy { get; private set; }
        internal static string Language { get; private set; }
        internal static bool IsAuthenticated { get; private set; }
        internal static LicenseStatus LicenseStatus { get; private set; } = LicenseStatus.Unlicensed;

        /// <summary>What the page is started with: the API parameters, map ids and language.</summary>
        internal static object PageParameters { get; private set; }

        internal static void SetGmapInstalledPath(string path) => InstalledPath = path;
        internal static void SetWebProxy(IWebProxy proxy) => WebProxy = proxy;
        internal static void SetWebView2Language(ECultureType culture) => Language = culture.ToLiteralNotation();

        internal static void Authenticate(GmapAuthenticationParameters parameters)
        {
            IsAuthenticated = false;
            var validator = new LicenseValidator(LicenseService.ServiceAddress,
                new LicenseClientInfo(parameters.GoogleMapsCustomerId, parameters.EnvironmentVariables["GmapXCustomerCalvobexKey"]),
                typeof(GmapProxy).Assembly.GetName().Version.ToString(), false);
            validator.ValidateAsync().GetAwaiter().GetResult();
            LicenseStatus = validator.Status;
            if (LicenseStatus != LicenseStatus.Licensed) return;
            PageParameters = new { api = parameters.GoogleMapsParameters, mapIds = parameters.MapIds, language = parameters.CultureName };
            IsAuthenticated = true;
        }

        internal static void UnAuthenticate()
        {
            IsAuthenticated = false;
            PageParameters = null;
        }

        /// <summary>Clears the marker images the maps drew.</summary>
        internal static void ClearCache()
        {
            var folder = Features.Collections.MarkerCollections.PointIcon.IconPaths["BallPinsDefault"];
            if (Directory.Exists(folder)) Directory.Delete(folder, true);
        }
    }

    internal static class GoogleMapHelper
    {
        /// <summary>The map type the page names ("satellite" …).</summary>
        internal static EMapTypeId InnerMapTypeIdFromString(string mapTypeId) => (EMapTypeId)Enum.Parse(typeof(EMapTypeId), mapTypeId, true);
    }

    internal static class CultureNames
    {
        internal static string ToCultureNameString(this ECultureType culture) => culture.ToLiteralNotation();
    }

    public partial class Map
    {
        /// <summary>The folder of this control's assembly (where the page and its resources are looked for).</summary>
        private static bool GetGmapInstalledPath(out string path)
        {
            path = Path.GetDirectoryName(typeof(Map).Assembly.Location);
            return !string.IsNullOrEmpty(path) && Directory.Exists(path);
        }
    }

    /// <summary>The request of GetMapImageAsync: the view and the layers to draw.</summary>
    internal sealed class Obj
    {
        public string center { get; set; }
        public int version { get; set; }
        public int width { get; set; }
        public int height { get; set; }
        public double[] mapBounds { get; set; }
        public double zoomScale { get; set; }
        public object[] featureLayers { get; set; }
        public bool[] layerVisibility { get; set; }
    }
}

namespace Calvobex.GoogleMap.Internals
{
    /// <summary>
    /// Stand-in for the browser host's window and memory handling of the maps (a window-procedure hook, trimming the
    /// browser's memory): WebView2 does both itself here; the calls do nothing.
    /// </summary>
    internal sealed class ThreadUtility
    {
        internal static void InstallOrResumeHookOnWindowProc() { }
        internal static void ManageGoogleMapMemory() { }
    }

    internal static class WebView2Utility
    {
        /// <summary>The folder WebView2 keeps the maps' browser data in (beside the program: "&lt;exe&gt;.WebView2").</summary>
        internal static string UserDataFolder => Path.Combine(AppDomain.CurrentDomain.BaseDirectory, Path.GetFileName(Assembly.GetEntryAssembly()?.Location ?? "Map") + ".WebView2");

        /// <summary>The installed WebView2 runtime's version (empty where none is installed).</summary>
        internal static string RuntimeIdKey
        {
            get
            {
                try { return CoreWebView2Environment.GetAvailableBrowserVersionString(); }
                catch (WebView2RuntimeNotFoundException) { return ""; }
            }
        }

        internal static bool RemoveWebView2UserDataFolder()
        {
            if (!Directory.Exists(UserDataFolder)) return false;
            Directory.Delete(UserDataFolder, true);
            return true;
        }
    }
}
