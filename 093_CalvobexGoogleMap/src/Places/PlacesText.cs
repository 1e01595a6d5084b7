// The places classes' readers of the page's replies and the request checks, under the names they use (the
// page-script layer is not in the repository; written from the callers). One text format (Web.DataSerializer).
using System;
using System.Collections.Generic;
using System.Globalization;
using Calvobex.GoogleMap.GeoData;
using Calvobex.GoogleMap.Web;

namespace Calvobex.GoogleMap.Places
{
    /// <summary>
    /// Tokenizer, ReplyConvert and ReplyData only forward to DataSerializer or to invariant-culture
    /// parsing. Changing the format there changes all three.
    /// </summary>
    internal static class Tokenizer
    {
        internal const string NULL = DataSerializer.EmptyValue;
        internal static string getSeparator(uint level) => DataSerializer.GetMemberDelimiter(level);
        internal static string[] tokenize(string json, string separator) => DataSerializer.SplitMembers(json, separator);
        internal static string getString(string text) => DataSerializer.DecodeString(text);
        /// <summary>
        /// Parsing ignores the thread's culture. Text that is not a whole number throws
        /// FormatException, and a number outside int throws OverflowException, so callers must
        /// handle the empty marker first.
        /// </summary>
        internal static int getInt(string text) => int.Parse(text, CultureInfo.InvariantCulture);
        /// <summary>
        /// Under the invariant culture "1.5" reads as 1.5 even on a machine whose culture writes a
        /// decimal comma.
        /// </summary>
        internal static double getDouble(string text) => double.Parse(text, CultureInfo.InvariantCulture);
        /// <summary>
        /// The items read at the given level are added to the list the caller passes in.
        /// </summary>
        internal static void process<T>(List<T> list, string text, uint level) => DataSerializer.ReadArray(list, text, level);
    }

    internal static class ReplyConvert
    {
        internal const string Empty = DataSerializer.EmptyValue;
        internal static string GetMemberDelimiter(uint level) => DataSerializer.GetMemberDelimiter(level);
        internal static string[] SplitMembers(string source, string key) => DataSerializer.SplitMembers(source, key);
        internal static void ReadArray<T>(List<T> list, string text, uint level) => DataSerializer.ReadArray(list, text, level);
        internal static bool Convert_ToBoolean(string text) => DataSerializer.ReadBoolean(text);
        internal static int Convert_ToInt32(string text) => int.Parse(text, CultureInfo.InvariantCulture);
        internal static string Convert_ToString(string text) => DataSerializer.DecodeString(text);
        /// <summary>
        /// ulong.Parse rejects negative numbers, so "-1" throws OverflowException.
        /// </summary>
        internal static ulong Convert_ToUInt64(string text) => ulong.Parse(text, CultureInfo.InvariantCulture);
    }

    internal static class ReplyData
    {
        internal const string EmptyData = DataSerializer.EmptyValue;
        internal static string ReturnKeyData(uint level) => DataSerializer.GetMemberDelimiter(level);
        internal static string[] SplitData(string text, string key) => DataSerializer.SplitMembers(text, key);
        internal static string DecodeData(string text) => DataSerializer.DecodeString(text);
        internal static double ParseDoubleData(string text) => double.Parse(text, CultureInfo.InvariantCulture);
        internal static int ParseIntData(string text) => int.Parse(text, CultureInfo.InvariantCulture);
    }

    internal static class XmlConvert
    {
        /// <summary>
        /// The match ignores case, so "operational" gives OPERATIONAL. Numeric text such as "1"
        /// gives CLOSED_TEMPORARILY, and an unknown name throws ArgumentException.
        /// </summary>
        internal static EBusinessStatus EBusinessStatus(string status) => (EBusinessStatus)Enum.Parse(typeof(EBusinessStatus), status, true);
    }

    internal static class Expression
    {
        internal static void VerifyArgument(bool condition, string name, string message)
        {
            // The exception carries name as its ParamName.
            if (!condition) throw new ArgumentException(message, name);
        }
    }

    internal static class ParameterValidations
    {
        internal static void ValidateNullParameter(object value, string name)
        {
            // Only null is rejected, so an empty PhoneNumber passes
            // FindPlaceFromPhoneNumberRequest.Validate.
            if (value == null) throw new ArgumentNullException(name);
        }
    }

    /// <summary>
    /// These extensions bind only when a uint is passed. A plain ToString() call still uses the
    /// object's own method.
    /// </summary>
    internal static class LocationTexts
    {
        /// <summary>"south,west|north,east" and "lat,lng" as the places requests send them.</summary>
        internal static string ToString(this LatLngBounds bounds, uint level) =>
            string.Format(CultureInfo.InvariantCulture, "{0},{1}|{2},{3}", bounds.South, bounds.West, bounds.North, bounds.East);

        /// <summary>
        /// Invariant formatting keeps a decimal point: Lat 48.1 and Lng 11.5 give "48.1,11.5", and
        /// bounds with South 1.5, West 2, North 3 and East 4 give "1.5,2|3,4".
        /// </summary>
        internal static string ToString(this LatLng location, uint level) =>
            string.Format(CultureInfo.InvariantCulture, "{0},{1}", location.Lat, location.Lng);
    }

    /// <summary>A point of a location bias (FindPlaceFromQueryRequest).</summary>
    public class PlaceLocation
    {
        /// <summary>
        /// Neither coordinate is checked against a range.
        /// </summary>
        public double Latitude { get; set; }
        public double Longitude { get; set; }
    }

    /// <summary>Location biases of FindPlaceFromQueryRequest: a circle, a rectangle (corners One, Two), the caller's IP, a point.</summary>
    public class PlaceLocationBiasCircleType
    {
        public double Radius { get; set; }
        public PlaceLocation Location { get; set; }
    }

    public class PlaceLocationBiasRectangleType
    {
        /// <summary>
        /// Nothing here enforces which corner One and Two are, or their order.
        /// </summary>
        public PlaceLocation One { get; set; }
        public PlaceLocation Two { get; set; }
    }

    /// <summary>
    /// The type alone selects the IP bias; it has no data.
    /// </summary>
    public class PlaceLocationBiasIpBiasType { }

    public class PlaceLocationBiasCoordinatesType
    {
        public PlaceLocation Coordinates { get; set; }
    }
}
