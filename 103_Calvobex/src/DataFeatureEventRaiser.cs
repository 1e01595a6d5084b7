/*
 * Turns a loosely typed geometry object, read through dynamic member access, into the matching
 * strongly typed Geometry by switching on its Type and walking the nesting depth each kind uses. A
 * point has one coordinate array, lines have a list of them, polygons a list of lists, and
 * multi-polygons three levels. A geometry collection calls this same method again for each member.
 * Any failure while reading or converting yields null instead of an exception.
 */
using Calvobex.GoogleMap.DataLayers.Geometries;
using Calvobex.GoogleMap.GeoData;
using System;
using System.Collections.Generic;
using System.Dynamic;

partial class DataFeatureEventRaiser
{
    /// <summary>
    /// Returns null when Type is not a handled option, a member is missing, or a coordinate can't
    /// be converted to double, so callers must check for null.
    /// </summary>
    Geometry RetrieveGeometry(dynamic extendedGeometry)
    {
        GeometryTypeOption gt;
        Geometry retVal = null;

        try
        {
            // The dynamic value is converted to the enum at runtime; a missing Type member throws
            // and lands in the catch.
            gt = extendedGeometry.Type;

            switch (gt)
            {
                case GeometryTypeOption.Point:

                    dynamic pt = extendedGeometry.Coordinates;

                    // Only the first two entries of each coordinate array are read; any further
                    // values are ignored, and an array shorter than two throws and gives null.
                    retVal = new Point((double)pt[0], (double)pt[1]);
                    break;

                case GeometryTypeOption.MultiPoint:

                    List<Point> points = new List<Point>();

                    foreach (dynamic p2 in extendedGeometry.Coordinates)
                    {
                        points.Add(new Point((double)p2[0], (double)p2[1]));
                    }
                    retVal = new MultiPoint(points);
                    break;

                case GeometryTypeOption.LineString:

                    List<LatLng> lls = new List<LatLng>();

                    foreach (dynamic ls in extendedGeometry.Coordinates)
                    {
                        lls.Add(new LatLng((double)ls[0], (double)ls[1]));
                    }
                    retVal = new LineString(new Path(lls));

                    break;

                case GeometryTypeOption.MultiLineString:

                    List<LineString> lineStrings = new List<LineString>();

                    foreach (dynamic mls in extendedGeometry.Coordinates)
                    {
                        List<LatLng> llls = new List<LatLng>();
                        foreach (dynamic ls in mls)
                        {
                            llls.Add(new LatLng((double)ls[0], (double)ls[1]));
                        }

                        lineStrings.Add(new LineString(new Path(llls)));
                    }

                    retVal = new MultiLineString(lineStrings);
                    break;

                case GeometryTypeOption.Polygon:

                    List<LinearRing> linearRings = new List<LinearRing>();

                    // Each inner list becomes one ring of the polygon, kept in input order.
                    foreach (dynamic ls in extendedGeometry.Coordinates)
                    {
                        List<LatLng> llls = new List<LatLng>();
                        foreach (dynamic p in ls)
                        {
                            llls.Add(new LatLng((double)p[0], (double)p[1]));
                        }

                        linearRings.Add(new LinearRing(llls));
                    }

                    retVal = new Polygon(linearRings);
                    break;

                case GeometryTypeOption.MultiPolygon:

                    List<Polygon> polys = new List<Polygon>();

                    foreach (dynamic poly in extendedGeometry.Coordinates)
                    {
                        List<LinearRing> llss = new List<LinearRing>();

                        foreach (dynamic ls in poly)
                        {
                            List<LatLng> llls = new List<LatLng>();
                            foreach (dynamic p in ls)
                            {
                                llls.Add(new LatLng((double)p[0], (double)p[1]));
                            }

                            llss.Add(new LinearRing(llls));
                        }

                        polys.Add(new Polygon(llss));
                    }

                    retVal = new MultiPolygon(polys);
                    break;

                case GeometryTypeOption.GeometryCollection:

                    List<Geometry> geometries = new List<Geometry>();

                    foreach (dynamic geo in extendedGeometry.Geometries)
                    {
                        // A member that fails to convert is caught inside its own call and added
                        // as null, so the collection is still built rather than the whole result
                        // becoming null.
                        geometries.Add(RetrieveGeometry(geo));
                    }

                    retVal = new GeometryCollection(geometries);
                    break;
            }
        }
        catch
        {
            // Discards any partly built geometry, so one bad coordinate anywhere outside a
            // collection member makes the whole result null.
            retVal = null;
        }

        return retVal;
    }
}
