// The page-script layer of the map control (not in the repository; written from its callers): a value that the
// page holds as a script variable (LatLng, LatLngBounds, Path …) and the helpers that build, queue and run its scripts.
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Globalization;
using System.Threading.Tasks;
using System.Web.Script.Serialization;

namespace Calvobex.GoogleMap.JavaScript
{
    internal enum WebMessageType { LatLng, LatLngBounds, Path }

    internal static class Format
    {
        internal static string VariableName(WebMessageType type) => "cgm" + type;
    }

    public abstract class WebMessage
    {
        /// <summary>How much deeper a nested value's members are delimited.</summary>
        internal const uint IncrementIndentation = 2;

        /// <summary>Values waiting to be turned into the page's script variables (a value leaves it when it is).</summary>
        internal static readonly HashSet<WebMessage> SerializationCollection = new HashSet<WebMessage>();


        /// <summary>The value as the page's script takes it.</summary>
        internal virtual string Initialize(uint mapId) =>
            GetJson(0) ?? GetParams(mapId) ?? ToJson(0) ?? ToScriptObject(0) ?? ToUrlString(0) ?? ToWebMessage(0) ?? GetMessageString(0)
            ?? Generate(0) ?? toAttributeCollection(0) ?? GetNearbyQueryParameters(0) ?? ToJson();

        /// <summary>The value as the page's script takes it (a request handed to a service).</summary>
        internal string Serialize(uint level) => Initialize(level);

        /// <summary>The value written member by member (Web.DataSerializer), where a class writes itself so.</summary>
        internal virtual string GetJson(uint offset) => null;

        /// <summary>The value's parameters as a script object, where a class writes itself so.</summary>
        internal virtual string GetParams(uint mapVersion) => null;

        // The same writer under the names the classes override it by.
        internal virtual string ToJson(uint level) => null;
        internal virtual string ToScriptObject(uint level) => null;
        internal virtual string ToUrlString(uint level) => null;
        internal string ToUrlString() => ToUrlString(0) ?? (this is GeoData.Path path ? Features.Collections.PathText.ConvertToString(path) : ToString());
        internal virtual string ToWebMessage(uint level) => null;
        internal virtual string GetMessageString(uint level) => null;
        internal virtual string Generate(uint level) => null;
        internal virtual string toAttributeCollection(uint level) => null;
        internal virtual string GetNearbyQueryParameters(uint level) => null;

        /// <summary>
        /// The builder of a request's attributes by number (PlaceRequest): the attribute codes are hidden in a table that
        /// is not in the repository; not decoded or replaced here: building fails.
        /// </summary>
        internal static object createAttributeBuilder(out bool first, out bool second, out bool third) =>
            throw new NotSupportedException("The table of request attributes is not in the repository.");

        protected static string JsonConstructor(object value) => new JavaScriptSerializer().Serialize(value);

        /// <summary>
        /// Script that sets the page variable to the value built from the parts: "lat,lng" each (one: a LatLng, two: a
        /// LatLngBounds, a Path variable: an array), or one script expression (a binding's container path).
        /// </summary>
        protected static string GetInitializeScript(string variableName, params string[] parts)
        {
            string value;
            if (parts == null) value = "[]";
            else if (parts.Length == 1 && !Utility.ParseCoordinate(parts[0], out _, out _)) value = parts[0];
            else
            {
                var latLngs = Array.ConvertAll(parts, p => "new google.maps.LatLng(" + p + ")");
                value = variableName.StartsWith(Format.VariableName(WebMessageType.Path)) || parts.Length > 2 ? "[" + string.Join(",", latLngs) + "]"
                      : parts.Length == 2 ? "new google.maps.LatLngBounds(" + string.Join(",", latLngs) + ")"
                      : latLngs[0];
            }
            return $"window['{variableName}'] = {value};";
        }

        /// <summary>Reads "south,west,north,east".</summary>
        protected static bool Parse(string text, out double south, out double west, out double north, out double east)
        {
            south = west = north = east = 0;
            var parts = (text ?? "").Split(',');
            return parts.Length == 4 && Utility.ParseCoordinate(parts[0] + "," + parts[1], out south, out west)
                && Utility.ParseCoordinate(parts[2] + "," + parts[3], out north, out east);
        }

        internal string ToJson() => new JavaScriptSerializer().Serialize(this);
    }

    internal static class MapRegistry
    {
        internal const string DefaultContainerPath = "window";
        internal static string GetContainerPath(uint mapId) => "window.map" + mapId;
    }

    internal static class Utility
    {
        private static readonly Queue<string> Pending = new Queue<string>();

        /// <summary>True once the page has loaded its scripts; until then scripts wait in the queue.</summary>
        internal static bool IsJavaScriptActive { get; set; }

        internal static void EnqueueScript(string script) { lock (Pending) Pending.Enqueue(script); }

        internal static IList<string> DequeueScripts()
        {
            lock (Pending) { var all = new List<string>(Pending); Pending.Clear(); return all; }
        }

        internal static async void SafeHandleAsyncMethod(Task task)
        {
            try { await task; } catch (Exception ex) { Debug.WriteLine(ex); }
        }

        /// <summary>Reads "lat,lng".</summary>
        internal static bool ParseCoordinate(string text, out double lat, out double lng)
        {
            lat = lng = 0;
            var parts = (text ?? "").Split(',');
            return parts.Length == 2
                && double.TryParse(parts[0], NumberStyles.Float, CultureInfo.InvariantCulture, out lat)
                && double.TryParse(parts[1], NumberStyles.Float, CultureInfo.InvariantCulture, out lng);
        }
    }
}
