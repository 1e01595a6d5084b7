// The page-script layer's text format for values between the page and the map's classes (not in the repository;
// written from its callers). Page → C#: a class is its members by position, joined by the delimiter of its level;
// an array's items are joined by the delimiter of the level below its items; strings are URI-encoded; an absent
// member is empty. C# → page: members are written as a script object literal.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Reflection;
using System.Web.Script.Serialization;

namespace Calvobex.GoogleMap.Web
{
    internal static class DataSerializer
    {
        internal const string EmptyValue = "";
        internal const uint MemberOffset = 1;
        internal const uint RequestMemberOffset = 1;

        internal static string GetMemberDelimiter(uint offset) => "\u001F" + offset.ToString(CultureInfo.InvariantCulture) + "\u001F";

        internal static string[] SplitMembers(string text, string delimiter) => (text ?? "").Split(new[] { delimiter }, StringSplitOptions.None);

        internal static string DecodeString(string text) => Uri.UnescapeDataString(text);

        internal static bool ReadBoolean(string text) => text == "true" || text == "1";

        internal static T ReadEnum<T>(string text) where T : struct => (T)Enum.Parse(typeof(T), DecodeString(text), true);

        /// <summary>Adds the items of an array member: strings, numbers, or classes read at the given level.</summary>
        internal static void ReadArray<T>(List<T> list, string text, uint offset)
        {
            if (string.IsNullOrEmpty(text)) return;
            foreach (var item in SplitMembers(text, GetMemberDelimiter(offset - 1)))
            {
                if (typeof(T) == typeof(string)) list.Add((T)(object)DecodeString(item));
                else if (typeof(T).IsPrimitive) list.Add((T)Convert.ChangeType(item, typeof(T), CultureInfo.InvariantCulture));
                else list.Add((T)Activator.CreateInstance(typeof(T), BindingFlags.Instance | BindingFlags.Public | BindingFlags.NonPublic, null, new object[] { item, offset }, null));
            }
        }

        internal static string WriteClassHead(uint offset) => "{";

        internal static string WriteClassFoot(uint offset) => "}";

        internal static string WriteMember(string name, object value, uint offset) =>
            new JavaScriptSerializer().Serialize(name) + ":" + (value is JavaScript.WebMessage message ? message.GetJson(offset + 1) : new JavaScriptSerializer().Serialize(value)) + ",";
    }
}

namespace Calvobex.GoogleMap.JavaScript
{
    /// <summary>The same format under the names some classes read it by.</summary>
    internal static class Characters
    {
        internal const string strNullJson = Web.DataSerializer.EmptyValue;
        internal static string getSeparators(uint level) => Web.DataSerializer.GetMemberDelimiter(level);
        internal static string[] getParsedAttributes(string json, string separators) => Web.DataSerializer.SplitMembers(json, separators);
        internal static string getUnparsedAttributeText(string text) => Web.DataSerializer.DecodeString(text);
        internal static int parseInt(string text) => int.Parse(text, CultureInfo.InvariantCulture);
        internal static void parseList<T>(List<T> list, string text, uint level) => Web.DataSerializer.ReadArray(list, text, level);
    }
}

namespace Calvobex.GoogleMap.Geometries
{
    internal static class PathData
    {
        /// <summary>A path as a script array of LatLng literals: [{lat:…,lng:…},…].</summary>
        internal static string ToData(this GeoData.Path path) =>
            "[" + string.Join(",", path.LatLngs.ConvertAll(p => string.Format(CultureInfo.InvariantCulture, "{{lat:{0},lng:{1}}}", p.Lat, p.Lng))) + "]";

        internal static string ToData(this List<GeoData.Path> paths) => "[" + string.Join(",", paths.ConvertAll(ToData)) + "]";
    }
}
