// The data layer's page calls and text format (the page-script layer is not in the repository; written from the
// callers in DataService, DataFeature, Geometry and StyleOptions). Geometries cross as text: the type, then the
// body (points "lat,lng", paths "lat,lng;lat,lng…", parts joined by the delimiter of their level).
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text.RegularExpressions;
using System.Web.Script.Serialization;
using Calvobex.GoogleMap.Features.Collections;
using Calvobex.GoogleMap.GeoData;
using Calvobex.GoogleMap.Web;

namespace Calvobex.GoogleMap.Data
{
    internal sealed class JavaScriptCommands
    {
        internal static readonly JavaScriptCommands Empty = new JavaScriptCommands();
        internal const string EmptyString = "\"\"";

        /// <summary>A text (GeoJSON …) as a script string literal.</summary>
        internal string Encode(string text) => new JavaScriptSerializer().Serialize(text);

        internal const string DataLoadGeoJsonFromWebAsync = "cgm.data.loadGeoJson({0});";
        internal const string DataAddGeoJsonAsync = "cgm.data.addGeoJson({0});";
        internal const string DataAddFeatureAsync = "cgm.data.addFeature({0});";
        internal const string DataOverrideStyleAsync = "cgm.data.overrideStyle({0}, {1});";
        internal const string DataSetStyleAsync = "cgm.data.setStyle({0});";
        internal const string DataRevertStyleAsync = "cgm.data.revertStyle({0});";
        internal const string DataRevertAllStylesAsync = "cgm.data.revertStyle();";
        internal const string DataGetStyleAsync = "cgm.data.getStyle();";
        internal const string DataRemoveFeatureAsync = "cgm.data.remove({0});";
        internal const string DataRemoveAllFeaturesAsync = "cgm.data.removeAll();";
    }

    internal static class Resources
    {
        /// <summary>The split pattern of a style directive: its members joined by the delimiter of the level.</summary>
        internal static string PatternStyleOptions(uint version) => Regex.Escape(DataSerializer.GetMemberDelimiter(version));
    }

    internal static class UrlStringExtensions
    {
        internal static string GetUrlDivider(uint count) => DataSerializer.GetMemberDelimiter(count);
        internal static string[] SplitUrl(string url, string divider) => DataSerializer.SplitMembers(url, divider);

        /// <summary>Reads geometries of one level: each part is a geometry (type, then body one level deeper).</summary>
        internal static void FromUrlString(this List<Geometry> geometries, string url, uint count)
        {
            if (string.IsNullOrEmpty(url)) return;
            foreach (var part in SplitUrl(url, GetUrlDivider(count))) geometries.Add(DataText.ReadGeometry(part, count + 1));
        }

        /// <summary>Reads paths ("lat,lng;lat,lng…") joined by the divider; an empty part stands for an empty path.</summary>
        internal static void FromUrlString(this List<Path> paths, string url, string divider, string empty)
        {
            if (string.IsNullOrEmpty(url)) return;
            foreach (var part in SplitUrl(url, divider)) paths.Add(DataText.ReadPath(part == empty ? "" : part));
        }

        /// <summary>The path as a script object: [{lat, lng}…].</summary>
        internal static object ToObject(this Path path) => path.LatLngs.Select(p => new { lat = p.Lat, lng = p.Lng }).ToArray();

        internal static object _getGeometry(this DataFeature feature) => feature.Geometry?.ToObject();

        internal static string _getHex(this StyleOptions style, uint version) => style.ToWebMessage(version);
    }

    internal static class DataText
    {
        internal static Path ReadPath(string text) =>
            new Path(text.Split(new[] { ';' }, StringSplitOptions.RemoveEmptyEntries)
                .Select(p => JavaScript.Utility.ParseCoordinate(p, out var lat, out var lng) ? new LatLng(lat, lng) : throw new FormatException(p)).ToList());

        /// <summary>A geometry written as its type and body joined by the delimiter of the level.</summary>
        internal static Geometry ReadGeometry(string text, uint level)
        {
            var parts = DataSerializer.SplitMembers(text, DataSerializer.GetMemberDelimiter(level));
            var body = parts.Length > 1 ? parts[1] : "";
            switch ((EGeometryType)Enum.Parse(typeof(EGeometryType), parts[0], true))
            {
                case EGeometryType.POINT: return new Point(body);
                case EGeometryType.LINESTRING: return new LineString(body);
                case EGeometryType.POLYGON: return new Polygon(body, level + 1);
                case EGeometryType.MULTIPOINT: return new MultiPoint(body, level + 1);
                case EGeometryType.MULTILINESTRING: return new MultiLineString(body, level + 1);
                case EGeometryType.MULTIPOLYGON: return new MultiPolygon(body, level + 1);
                default: return new GeometryCollection(body, level + 1);
            }
        }

        /// <summary>Feature properties: keys and values by turns, joined by the delimiter of the level.</summary>
        internal static void ReadProperties(Dictionary<string, string> properties, string text, uint level)
        {
            var parts = DataSerializer.SplitMembers(text, DataSerializer.GetMemberDelimiter(level));
            for (int i = 0; i + 1 < parts.Length; i += 2) properties[DataSerializer.DecodeString(parts[i])] = DataSerializer.DecodeString(parts[i + 1]);
        }
    }
}
