// The directions classes' readers of the page's replies, under the several names they use, and the page calls of
// DirectionsRequest (the page-script layer is not in the repository; written from the callers). All read one format
// (Web.DataSerializer): members by position joined by the delimiter of their level, strings URI-encoded, an absent
// member empty; lists' items one level deeper.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using Calvobex.GoogleMap.GeoData;
using Calvobex.GoogleMap.Web;

namespace Calvobex.GoogleMap.Directions
{
    internal static class DecodingUtilities
    {
        internal const string DataNotAvailable = DataSerializer.EmptyValue;
        internal static string GetNextContext(uint level) => DataSerializer.GetMemberDelimiter(level);
        internal static string[] GetContextValues(string json, string separator) => DataSerializer.SplitMembers(json, separator);
        internal static string DecodeString(string text) => DataSerializer.DecodeString(text);
        internal static double DecodeDouble(string text) => double.Parse(text, CultureInfo.InvariantCulture);
        internal static DateTime DecodeDateTime(string text) => DateTime.Parse(DecodeString(text), CultureInfo.InvariantCulture, DateTimeStyles.RoundtripKind);

        /// <summary>Adds the points of "lat,lng;lat,lng…".</summary>
        internal static void GetLatLngs(List<LatLng> path, string text) => path.AddRange(Data.DataText.ReadPath(text).LatLngs);
    }

    internal static class StringParser
    {
        internal const string NullValue = DataSerializer.EmptyValue;
        internal static string GetSeparator(uint level) => DataSerializer.GetMemberDelimiter(level);
        internal static string[] SplitData(string data, string separator) => DataSerializer.SplitMembers(data, separator);
        internal static int ParseInt(string text) => int.Parse(text, CultureInfo.InvariantCulture);
        internal static double ParseDouble(string text) => double.Parse(text, CultureInfo.InvariantCulture);
        internal static void ParseStringToList<T>(List<T> list, string text, uint level) => DataSerializer.ReadArray(list, text, level);
    }

    internal static class WebMessageParser
    {
        internal const string NullValue = DataSerializer.EmptyValue;
        internal static string GetSeparator(uint level) => DataSerializer.GetMemberDelimiter(level);
        internal static string[] Split(string message, string separator) => DataSerializer.SplitMembers(message, separator);
        internal static string ParseString(string text) => DataSerializer.DecodeString(text);
        internal static bool ParseBool(string text) => DataSerializer.ReadBoolean(text);
        internal static void FillList<T>(List<T> list, string text, uint level) => DataSerializer.ReadArray(list, text, level);

        /// <summary>A list of points ("lat,lng;…").</summary>
        internal static void FillList(List<LatLng> list, string text) => DecodingUtilities.GetLatLngs(list, text);
    }

    /// <summary>The result object's members by position (DirectionsResult).</summary>
    internal enum EMainObjectProperty { Routes = 0, AvailableTravelModes = 2, GeocodedWaypoints = 5 }

    internal static class Util
    {
        internal const string Undefined = DataSerializer.EmptyValue;
        internal static string Indent(uint level) => DataSerializer.GetMemberDelimiter(level);
        internal static string[] GetPartialJsCodeSplitForObject(string text, string indentation) => DataSerializer.SplitMembers(text, indentation);
        internal static void FillListWithJsCodeObjects<T>(List<T> list, string text, uint level) => DataSerializer.ReadArray(list, text, level);
    }

    internal static class Misc
    {
        internal static class Serialiser
        {
            internal const string NULL_VALUE = DataSerializer.EmptyValue;
            internal const uint INC_TABS = 2;
            // A route's members by position.
            internal const int INDEX_BOUNDS = 0, INDEX_COPYRIGHTS = 1, INDEX_LEGS = 2, INDEX_OVERVIEW_PATH = 3, INDEX_OVERVIEW_POLYLINE = 4,
                INDEX_SUMMARY = 5, INDEX_WARNINGS = 6, INDEX_WAYPOINT_ORDER = 7, INDEX_FARE = 8;
            internal static string[] Deserialise(string data, string separator) => DataSerializer.SplitMembers(data, separator);
        }

        internal static class Utility
        {
            internal static string GetTabs(uint tabs) => DataSerializer.GetMemberDelimiter(tabs);
            internal static string TrimQuotes(string text) => DataSerializer.DecodeString(text).Trim('"', '\'');
            internal static void PopulateList<T>(List<T> list, string text, uint tabs = 1) => DataSerializer.ReadArray(list, text, tabs);
        }
    }

    /// <summary>The request's values for the page's script (DataClientUtilities) and the names the page gives them.</summary>
    internal static class DataClientUtilities
    {
        internal static string EncodeString(string text, string separator) => new System.Web.Script.Serialization.JavaScriptSerializer().Serialize(text) + separator;
        internal static string EncodeLatLng(LatLng location, string separator) =>
            string.Format(CultureInfo.InvariantCulture, "{{lat:{0},lng:{1}}}", location.Lat, location.Lng) + separator;
        internal static string EncodeDateTime(DateTime? time, string separator) =>
            (time.HasValue ? "new Date(" + new DateTimeOffset(time.Value.ToUniversalTime()).ToUnixTimeMilliseconds().ToString(CultureInfo.InvariantCulture) + ")" : "null") + separator;
    }

    internal static class TravelModes
    {
        internal static ETravelMode TravelModeFromString(string mode) => TravelUtils.FromJavaScript(mode);
    }

    internal static class EnumTexts
    {
        /// <summary>A script name ("DRIVING", "HEAVY_RAIL") as the enum member (Driving, HeavyRail).</summary>
        internal static T JsToENum<T>(this string text) where T : struct =>
            (T)Enum.Parse(typeof(T), DataSerializer.DecodeString(text).Replace("_", ""), true);

        internal static string Unescape(this string text) => DataSerializer.DecodeString(text);
    }

    internal static class ResultValues
    {
        public static void Clear(this Time time) { time.Text = null; time.TimeZone = null; time.Value = null; }
        public static void Clear(this Distance distance) { distance.Text = null; distance.Value = null; }
        public static void Clear(this Duration duration) { duration.Text = null; duration.Value = null; }
    }

    internal static class EnumUtils
    {
        /// <summary>The script name of an enum value: its entry in the names (indexed by the enum's number).</summary>
        internal static string ToJavaScript(int value, string[] names) => names[value];
    }

    internal static class TimeUtils
    {
        /// <summary>A time as a script Date.</summary>
        internal static string ToJavaScript(DateTime time, uint level) =>
            "new Date(" + new DateTimeOffset(time.ToUniversalTime()).ToUnixTimeMilliseconds().ToString(CultureInfo.InvariantCulture) + ")";
    }
}
