// Small types of the map control that its files use and no file declared (written from their callers).
using System;
using System.Globalization;
using System.Net;
using System.Windows;
using Calvobex.GoogleMap.GeoData;

/// <summary>Where a mouse event happened: on the control and on the map.</summary>
internal class MouseEventData
{
    public Point Position { get; set; }
    public LatLng Location { get; set; }

    public MouseEventData(Point position, LatLng location)
    {
        Position = position;
        Location = location;
    }
}

namespace Calvobex.GoogleMap.GoogleData
{
    /// <summary>A size in pixels; read from "width,height".</summary>
    public class GSize
    {
        public double Width { get; set; }
        public double Height { get; set; }

        public GSize(double width, double height) { Width = width; Height = height; }

        internal GSize(string data)
        {
            var parts = data.Split(',');
            Width = double.Parse(parts[0], CultureInfo.InvariantCulture);
            Height = double.Parse(parts[1], CultureInfo.InvariantCulture);
        }
    }
}

namespace Calvobex.GoogleMap
{
    /// <summary>The web proxy the data source's requests go through.</summary>
    public class WebProxyServer
    {
        public string ipAddress { get; set; }
        public int portNumber { get; set; }
        public string username { get; set; }
        public string password { get; set; }

        internal bool isValid() => !string.IsNullOrEmpty(ipAddress) && portNumber > 0 && portNumber <= 65535;
        internal bool useCredentials() => !string.IsNullOrEmpty(username);
    }
}

namespace Calvobex.GoogleMap
{
    /// <summary>The page-script layer's text format (Web.DataSerializer) under the names some classes read it by.</summary>
    internal static class TextFormat
    {
        internal const string EmptyValue = Web.DataSerializer.EmptyValue;
        internal static string GetMemberDelimiter(uint level) => Web.DataSerializer.GetMemberDelimiter(level);
        internal static string[] SplitMembers(string data, string separator) => Web.DataSerializer.SplitMembers(data, separator);
        internal static string DecodeString(string text) => Web.DataSerializer.DecodeString(text);
        internal static Data.Geometry ReadGeometry(string text, uint level) => Data.DataText.ReadGeometry(text, level);
        internal static void ReadProperties(System.Collections.Generic.Dictionary<string, string> properties, string text, uint level) => Data.DataText.ReadProperties(properties, text, level);
    }

    internal static class ojgpk
    {
        internal const string EmptyValue = Web.DataSerializer.EmptyValue;
        internal static readonly HiddenStringTable clptl = new HiddenStringTable();
    }
}

namespace Calvobex.HelperFunctionsData
{
    /// <summary>The page-script layer's text format (Web.DataSerializer) under the names the KML classes read it by.</summary>
    internal static class InternalHelperFunctions
    {
        internal const string NullValue = Calvobex.GoogleMap.Web.DataSerializer.EmptyValue;
        internal static string GetSeparator(uint depth) => Calvobex.GoogleMap.Web.DataSerializer.GetMemberDelimiter(depth);
        internal static string[] SplitFields(string data, string separator) => Calvobex.GoogleMap.Web.DataSerializer.SplitMembers(data, separator);
        internal static string DecodeString(string text) => Calvobex.GoogleMap.Web.DataSerializer.DecodeString(text);
        internal static bool ParseBool(string text) => Calvobex.GoogleMap.Web.DataSerializer.ReadBoolean(text);
    }
}

namespace Calvobex.GoogleMap.GoogleData
{
    internal static class GoogleMapConstants
    {
        internal static class String
        {
            internal const string RgbaStart = "rgba(";
            internal const string RgbaEnd = ")";
            internal const string CommaAndSpace = ", ";
            internal const string InvalidValue = " has an invalid value.";
        }
    }
}

namespace Calvobex.GoogleMap.DisplaySettings
{
    internal static class CalvobexColorNames
    {
        /// <summary>The colour's name where it is one of the named colours (e.g. "Red"), else its "AARRGGBB" text.</summary>
        internal static string ToNameString(this CalvobexData.CalvobexColor color)
        {
            foreach (var property in typeof(CalvobexData.CalvobexColor).GetProperties(System.Reflection.BindingFlags.Public | System.Reflection.BindingFlags.Static))
                if (property.PropertyType == typeof(CalvobexData.CalvobexColor) && color.Equals(property.GetValue(null))) return property.Name;
            return color.ToString();
        }
    }
}

namespace Calvobex.GoogleMap.JavaScript
{
    internal static class StringConstructors
    {
        /// <summary>Text of an object's public properties, the named ones first: "BallPin Type=BallPin, Lat=…".</summary>
        internal static string StringConstructor(this object value, bool includeNulls, params string[] first)
        {
            var parts = new System.Collections.Generic.List<string>();
            var properties = new System.Collections.Generic.List<System.Reflection.PropertyInfo>(value.GetType().GetProperties());
            properties.Sort((a, b) => (System.Array.IndexOf(first, a.Name) < 0).CompareTo(System.Array.IndexOf(first, b.Name) < 0));
            foreach (var property in properties)
            {
                if (property.GetIndexParameters().Length > 0) continue;
                var item = property.GetValue(value);
                if (item != null || includeNulls) parts.Add(property.Name + "=" + item);
            }
            return value.GetType().Name + " " + string.Join(", ", parts);
        }
    }
}
