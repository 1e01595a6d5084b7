/*
 * Defines the map geometry types (point, line string, polygon, their multi forms and a mixed
 * collection) and turns each into two outputs: a nested anonymous object from ToObject and a URL
 * fragment from ToUrlString. Container types build both outputs by walking their members in list
 * order and calling the same method on each, so the result nests as deep as the geometry does. The
 * internal constructors that take a url and count go the other way: they split a fragment with a
 * divider chosen from the nesting count and build one member per piece. Equality compares members
 * in order, and hash codes come from ToString, which each subclass maps to its URL fragment.
 */
using Calvobex.GoogleMap.GeoData;
using Calvobex.GoogleMap.JavaScript;
using System;
using System.Collections.Generic;
using System.Linq;

namespace Calvobex.GoogleMap.Data
{
    /// <summary>
    /// Each geometry carries a fixed EGeometryType; subclasses supply Clear, ToObject and
    /// ToUrlString.
    /// </summary>
    public abstract class Geometry : WebMessage
    {
        internal static readonly string urlMagic;

        /// <summary>
        /// Separator that GeometryCollection.ToUrlString places before each member's URL form.
        /// </summary>
        internal static readonly string urlDivider;

        private EGeometryType geometryType;

        public EGeometryType Type
        {
            get { return this.geometryType; }
            private set { this.geometryType = value; }
        }

        /// <summary>
        /// The Type setter is private, so a geometry's kind is set here once and cannot change
        /// afterwards.
        /// </summary>
        protected Geometry(EGeometryType type)
        {
            this.Type = type;
        }

        public abstract void Clear();

        /// <summary>
        /// Compares text forms, and in this class ToString is only the type name, so subclasses
        /// override Equals and ToString to compare contents; any object whose ToString gives the
        /// same text also counts as equal here.
        /// </summary>
        public override bool Equals(object obj)
        {
            if (obj == null)
            {
                return false;
            }

            return this.ToString() == obj.ToString();
        }

        /// <summary>
        /// Hashes the same text that Equals compares, so objects equal under this rule get the same
        /// hash.
        /// </summary>
        public override int GetHashCode()
        {
            return this.ToString().GetHashCode();
        }

        public override string ToString()
        {
            string s = this.Type + "";

            return s;
        }

        internal abstract object ToObject();

        /// <summary>
        /// The base URL form is just the type name; every subclass shown replaces it with its own
        /// encoding.
        /// </summary>
        internal override string ToUrlString(uint count)
        {
            return this.Type + "";
        }
    }

    public class GeometryCollection : Geometry
    {
        /// <summary>
        /// Header that starts a collection's URL string, written before any member.
        /// </summary>
        private static readonly string urlElementHeader;

        private List<Geometry> geometries;

        public List<Geometry> Geometries
        {
            get { return this.geometries; }
            private set { this.geometries = value; }
        }

        public GeometryCollection(List<Geometry> geometries) : base(EGeometryType.GEOMETRYCOLLECTION)
        {
            this.Geometries = geometries;
        }

        /// <summary>
        /// Parsing is handed to the FromUrlString list extension, with count giving the nesting
        /// level, as the other url constructors use it to pick their dividers.
        /// </summary>
        internal GeometryCollection(string url, uint count) : base(EGeometryType.GEOMETRYCOLLECTION)
        {
            this.Geometries = new List<Geometry>();

            this.Geometries.FromUrlString(url, count);
        }

        public override void Clear()
        {
            this.Geometries.Clear();
        }

        /// <summary>
        /// A non-GeometryCollection, including null, gives false; otherwise counts must match and
        /// members must be equal pair by pair. Order matters: [A, B] and [B, A] are not equal.
        /// </summary>
        public override bool Equals(object obj)
        {
            if (!(obj is GeometryCollection))
            {
                return false;
            }

            GeometryCollection geometryCollection = (GeometryCollection)obj;

            if (this.Geometries.Count != geometryCollection.Geometries.Count)
            {
                return false;
            }

            for (int i = 0; i < this.Geometries.Count; i++)
            {
                if (!this.Geometries[i].Equals(geometryCollection.Geometries[i]))
                {
                    return false;
                }
            }

            return true;
        }

        /// <summary>
        /// Hash of the URL string that ToString returns.
        /// </summary>
        public override int GetHashCode()
        {
            return this.ToString().GetHashCode();
        }

        public override string ToString()
        {
            return this.ToUrlString();
        }

        /// <summary>
        /// Builds an object with "type" (the enum name) and "t", an array holding each member's
        /// ToObject result in list order; members that are containers nest their own arrays inside
        /// it.
        /// </summary>
        internal override object ToObject()
        {
            var t = new object[this.Geometries.Count];
            var i = 0;

            foreach (var geometry in this.Geometries)
            {
                t[i] = geometry.ToObject();
                i++;
            }

            return new
            {
                type = this.Type.ToString(),

                t
            };
        }

        /// <summary>
        /// Starts from the header and appends urlDivider plus each member's URL string; an empty
        /// collection yields only the header.
        /// </summary>
        internal override string ToUrlString(uint count)
        {
            string url = urlElementHeader;

            foreach (var geometry in this.Geometries)
            {
                url += urlDivider + geometry.ToUrlString();
            }

            return url;
        }
    }

    public class LineString : Geometry
    {
        private Path path;

        public Path Path
        {
            get { return this.path; }
            private set { this.path = value; }
        }

        public LineString(Path path) : base(EGeometryType.LINESTRING)
        {
            this.Path = path;
        }

        /// <summary>
        /// The whole fragment goes to Path unsplit, since a line string is a single path.
        /// </summary>
        internal LineString(string url) : base(EGeometryType.LINESTRING)
        {
            this.Path = new Path(url);
        }

        /// <summary>
        /// Empties the path in place; the same Path object stays attached, so the line string can
        /// be refilled through it.
        /// </summary>
        public override void Clear()
        {
            this.Path.Clear();
        }

        /// <summary>
        /// The type test makes null or any other geometry give false; otherwise equality is the
        /// path's own Equals.
        /// </summary>
        public override bool Equals(object obj)
        {
            if (!(obj is LineString))
            {
                return false;
            }

            LineString lineString = (LineString)obj;

            return this.Path.Equals(lineString.Path);
        }

        public override int GetHashCode()
        {
            return this.ToString().GetHashCode();
        }

        public override string ToString()
        {
            return this.ToUrlString();
        }

        /// <summary>
        /// Holds "type" and "Path", the latter being the path's own object form.
        /// </summary>
        internal override object ToObject()
        {
            return new
            {
                type = this.Type.ToString(),

                Path = this.Path.ToObject()
            };
        }

        /// <summary>
        /// Prefixes ';' to the path's URL form: a path whose URL text is "X" gives ";X".
        /// </summary>
        internal override string ToUrlString(uint count)
        {
            return ";" + this.Path.ToUrlString();
        }
    }

    public class MultiLineString : Geometry
    {
        private List<LineString> lineStrings;

        public List<LineString> LineStrings
        {
            get { return this.lineStrings; }
            // Unlike the list properties of the other geometries, this one has a public setter, so
            // callers can replace the whole list.
            set { this.lineStrings = value; }
        }

        public MultiLineString(List<LineString> lineStrings) : base(EGeometryType.MULTILINESTRING)
        {
            this.LineStrings = lineStrings;
        }

        /// <summary>
        /// An empty fragment gives an empty list without any splitting. Otherwise the divider for
        /// this nesting count splits the fragment, and each piece becomes one line string in order;
        /// a fragment with two pieces yields two line strings.
        /// </summary>
        internal MultiLineString(string url, uint count) : base(EGeometryType.MULTILINESTRING)
        {
            this.LineStrings = new List<LineString>();

            if (url == string.Empty)
            {
                return;
            }

            string divider = UrlStringExtensions.GetUrlDivider(count);

            string[] pathUrls = UrlStringExtensions.SplitUrl(url, divider);

            for (var i = 0; i < pathUrls.Length; i++)
            {
                string pathUrl = pathUrls[i];

                this.LineStrings.Add(new LineString(pathUrl));
            }
        }

        public override void Clear()
        {
            this.LineStrings.Clear();
        }

        /// <summary>
        /// A non-MultiLineString, including null, gives false; otherwise counts must match and line
        /// strings must be equal pair by pair in order.
        /// </summary>
        public override bool Equals(object obj)
        {
            if (!(obj is MultiLineString))
            {
                return false;
            }

            MultiLineString multiLineString = (MultiLineString)obj;

            if (this.LineStrings.Count != multiLineString.LineStrings.Count)
            {
                return false;
            }

            for (int i = 0; i < this.LineStrings.Count; i++)
            {
                if (!this.LineStrings[i].Equals(multiLineString.LineStrings[i]))
                {
                    return false;
                }
            }

            return true;
        }

        public override int GetHashCode()
        {
            return this.ToString().GetHashCode();
        }

        public override string ToString()
        {
            return this.ToUrlString();
        }

        internal override object ToObject()
        {
            var t = new object[this.LineStrings.Count];
            var i = 0;

            foreach (var lineString in this.LineStrings)
            {
                t[i] = lineString.ToObject();
                i++;
            }

            return new
            {
                type = this.Type.ToString(),

                t
            };
        }

        /// <summary>
        /// Appends ';' plus each line string's URL form, which itself starts with ';', so every
        /// member adds two ';' in a row; an empty list gives "".
        /// </summary>
        internal override string ToUrlString(uint count)
        {
            string url = "";

            foreach (var lineString in this.LineStrings)
            {
                url += ";" + lineString.ToUrlString();
            }

            return url;
        }
    }

    public class MultiPoint : Geometry
    {
        private List<Point> points;

        public List<Point> Points
        {
            get { return this.points; }
            private set { this.points = value; }
        }

        public MultiPoint(List<Point> points) : base(EGeometryType.MULTIPOINT)
        {
            this.Points = points;
        }

        /// <summary>
        /// Same parse pattern as MultiLineString: empty gives no points, otherwise each divided
        /// piece is handed to the Point url constructor.
        /// </summary>
        internal MultiPoint(string url, uint count) : base(EGeometryType.MULTIPOINT)
        {
            this.Points = new List<Point>();

            if (url == string.Empty)
            {
                return;
            }

            string divider = UrlStringExtensions.GetUrlDivider(count);

            string[] pointUrls = UrlStringExtensions.SplitUrl(url, divider);

            for (var i = 0; i < pointUrls.Length; i++)
            {
                string pointUrl = pointUrls[i];

                this.Points.Add(new Point(pointUrl));
            }
        }

        public override void Clear()
        {
            this.Points.Clear();
        }

        /// <summary>
        /// A non-MultiPoint, including null, gives false; otherwise counts must match and points
        /// must be equal pair by pair in order.
        /// </summary>
        public override bool Equals(object obj)
        {
            if (!(obj is MultiPoint))
            {
                return false;
            }

            MultiPoint multiPoint = (MultiPoint)obj;

            if (this.Points.Count != multiPoint.Points.Count)
            {
                return false;
            }

            for (int i = 0; i < this.Points.Count; i++)
            {
                if (!this.Points[i].Equals(multiPoint.Points[i]))
                {
                    return false;
                }
            }

            return true;
        }

        public override int GetHashCode()
        {
            return this.ToString().GetHashCode();
        }

        public override string ToString()
        {
            return this.ToUrlString();
        }

        internal override object ToObject()
        {
            var t = new object[this.Points.Count];
            var i = 0;

            foreach (var point in this.Points)
            {
                t[i] = point.ToObject();
                i++;
            }

            return new
            {
                type = this.Type.ToString(),

                t
            };
        }

        /// <summary>
        /// Each point adds ';' and then its own form, which starts ";3s1"; a cleared point adds
        /// only ';', because its own form is empty.
        /// </summary>
        internal override string ToUrlString(uint count)
        {
            string url = "";

            foreach (var point in this.Points)
            {
                url += ";" + point.ToUrlString();
            }

            return url;
        }
    }

    public class MultiPolygon : Geometry
    {
        private List<Polygon> polygons;

        public List<Polygon> Polygons
        {
            get { return this.polygons; }
            private set { this.polygons = value; }
        }

        public MultiPolygon(List<Polygon> polygons) : base(EGeometryType.MULTIPOLYGON)
        {
            this.Polygons = polygons;
        }

        /// <summary>
        /// Needs two dividers: the one for count splits the fragment into polygons, and the one for
        /// count + 1 splits each polygon into rings, as rings sit one level deeper.
        /// </summary>
        internal MultiPolygon(string url, uint count) : base(EGeometryType.MULTIPOLYGON)
        {
            this.Polygons = new List<Polygon>();

            if (url == string.Empty)
            {
                return;
            }

            string divider = UrlStringExtensions.GetUrlDivider(count);

            string linearRingDivider = UrlStringExtensions.GetUrlDivider(count + 1);

            string[] polygonUrls = UrlStringExtensions.SplitUrl(url, divider);

            for (var i = 0; i < polygonUrls.Length; i++)
            {
                string polygonUrl = polygonUrls[i];

                List<Path> linearRings = new List<Path>();

                // Fills the ring list from the polygon piece through the list extension, using the
                // deeper divider, before the list is wrapped in a Polygon.
                linearRings.FromUrlString(polygonUrl, linearRingDivider, string.Empty);

                this.Polygons.Add(new Polygon(linearRings));
            }
        }

        public override void Clear()
        {
            this.Polygons.Clear();
        }

        /// <summary>
        /// A non-MultiPolygon, including null, gives false; otherwise counts must match and
        /// polygons must be equal pair by pair in order.
        /// </summary>
        public override bool Equals(object obj)
        {
            if (!(obj is MultiPolygon))
            {
                return false;
            }

            MultiPolygon multiPolygon = (MultiPolygon)obj;

            if (this.Polygons.Count != multiPolygon.Polygons.Count)
            {
                return false;
            }

            for (int i = 0; i < this.Polygons.Count; i++)
            {
                if (!this.Polygons[i].Equals(multiPolygon.Polygons[i]))
                {
                    return false;
                }
            }

            return true;
        }

        public override int GetHashCode()
        {
            return this.ToString().GetHashCode();
        }

        public override string ToString()
        {
            return this.ToUrlString();
        }

        internal override object ToObject()
        {
            var t = new object[this.Polygons.Count];
            var i = 0;

            foreach (var polygon in this.Polygons)
            {
                t[i] = polygon.ToObject();
                i++;
            }

            return new
            {
                type = this.Type.ToString(),

                t
            };
        }

        /// <summary>
        /// Appends ';' plus each polygon's URL form; an empty list gives "".
        /// </summary>
        internal override string ToUrlString(uint count)
        {
            string url = "";

            foreach (var polygon in this.Polygons)
            {
                url += ";" + polygon.ToUrlString();
            }

            return url;
        }
    }

    public class Point : Geometry
    {
        private LatLng latLng;

        public LatLng LatLng
        {
            get { return this.latLng; }
            private set { this.latLng = value; }
        }

        public Point(LatLng latLng) : base(EGeometryType.POINT)
        {
            this.LatLng = latLng;
        }

        /// <summary>
        /// LatLng parses the coordinate straight from the fragment.
        /// </summary>
        internal Point(string url) : base(EGeometryType.POINT)
        {
            this.LatLng = new LatLng(url);
        }

        /// <summary>
        /// The other Clear methods empty a list; this one drops the coordinate, and ToObject and
        /// ToUrlString test for that null.
        /// </summary>
        public override void Clear()
        {
            this.LatLng = null;
        }

        public override bool Equals(object obj)
        {
            if (!(obj is Point))
            {
                return false;
            }

            Point point = (Point)obj;

            // After Clear has set LatLng to null, a cleared point equals only another cleared
            // point.
            return object.Equals(this.LatLng, point.LatLng);
        }

        public override int GetHashCode()
        {
            return this.ToString().GetHashCode();
        }

        public override string ToString()
        {
            return this.ToUrlString();
        }

        /// <summary>
        /// With no coordinate the object has only "type"; otherwise Lat and Lng are added as
        /// properties with those names.
        /// </summary>
        internal override object ToObject()
        {
            if (this.LatLng == null)
            {
                return new
                {
                    type = this.Type.ToString()
                };
            }
            else
            {
                return new
                {
                    type = this.Type.ToString(),

                    this.LatLng.Lat,

                    this.LatLng.Lng
                };
            }
        }

        /// <summary>
        /// A cleared point has an empty URL form. Otherwise the LatLng text is percent-escaped and
        /// every '%' becomes '!', so the fragment holds no '%'; a space, for example, becomes "%20"
        /// and then "!20".
        /// </summary>
        internal override string ToUrlString(uint count)
        {
            if (this.LatLng == null)
            {
                return "";
            }
            else
            {
                return ";3s1" + Uri.EscapeDataString(this.LatLng + "").Replace("%", "!");
            }
        }
    }

    public class Polygon : Geometry
    {
        private List<Path> linearRings;

        public List<Path> LinearRings
        {
            get { return this.linearRings; }
            private set { this.linearRings = value; }
        }

        public Polygon(List<Path> linearRings) : base(EGeometryType.POLYGON)
        {
            this.LinearRings = linearRings;
        }

        /// <summary>
        /// Each divided piece becomes one ring Path. Here the divider comes from count itself,
        /// whereas MultiPolygon splits its rings with the divider for count + 1.
        /// </summary>
        internal Polygon(string url, uint count) : base(EGeometryType.POLYGON)
        {
            this.LinearRings = new List<Path>();

            if (url == string.Empty)
            {
                return;
            }

            string divider = UrlStringExtensions.GetUrlDivider(count);

            string[] linearRingUrls = UrlStringExtensions.SplitUrl(url, divider);

            for (var i = 0; i < linearRingUrls.Length; i++)
            {
                string linearRingUrl = linearRingUrls[i];

                this.LinearRings.Add(new Path(linearRingUrl));
            }
        }

        public override void Clear()
        {
            this.LinearRings.Clear();
        }

        /// <summary>
        /// A non-Polygon, including null, gives false; otherwise ring counts must match and rings
        /// must be equal pair by pair, so ring order matters.
        /// </summary>
        public override bool Equals(object obj)
        {
            if (!(obj is Polygon))
            {
                return false;
            }

            Polygon polygon = (Polygon)obj;

            if (this.LinearRings.Count != polygon.LinearRings.Count)
            {
                return false;
            }

            for (int i = 0; i < this.LinearRings.Count; i++)
            {
                if (!this.LinearRings[i].Equals(polygon.LinearRings[i]))
                {
                    return false;
                }
            }

            return true;
        }

        public override int GetHashCode()
        {
            return this.ToString().GetHashCode();
        }

        public override string ToString()
        {
            return this.ToUrlString();
        }

        /// <summary>
        /// Builds "type" plus "t", the array of each ring's object form in list order.
        /// </summary>
        internal override object ToObject()
        {
            var t = new object[this.LinearRings.Count];
            var i = 0;

            foreach (var linearRing in this.LinearRings)
            {
                t[i] = linearRing.ToObject();
                i++;
            }

            return new
            {
                type = this.Type.ToString(),

                t
            };
        }

        /// <summary>
        /// Appends ';' plus each ring's URL form; a polygon with no rings gives "".
        /// </summary>
        internal override string ToUrlString(uint count)
        {
            string url = "";

            foreach (var linearRing in this.LinearRings)
            {
                url += ";" + linearRing.ToUrlString();
            }

            return url;
        }
    }
}
