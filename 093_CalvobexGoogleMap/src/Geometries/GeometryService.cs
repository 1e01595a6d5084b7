using System.Threading.Tasks;


namespace Calvobex.GoogleMap.Geometries
{
    ///<summary>Provides geometry utility functions over spheroidal geometries (maps), computed by the map's geometry library.</summary>
    public sealed partial class GeometryService
    {
        /// <summary>
        /// Delegate run at the start of every public method, before any request is built; each call
        /// site relies on it running first.
        /// </summary>
        readonly Invoker invoke;
        readonly Requester requester;


        /// <summary>
        /// Internal, so instances come only from inside the library, which supplies both delegates.
        /// </summary>
        internal GeometryService(Invoker invoke, Requester requester)
        {
            this.invoke = invoke;
            this.requester = requester;
        }


        ///<summary>Compute the area of a closed path.
        ///Arguments: Path, optional radius of the sphere
        ///Return type: number</summary>
        public async Task<double> ComputeAreaAsync(GeoData.Path path, double? radiusOfSphere = null)
        {
            invoke();

            // A null radius falls back to DefaultRadiusOfSphere, so the script always receives an
            // explicit radius rather than relying on its own default.
            double radius = radiusOfSphere ?? DefaultRadiusOfSphere;
            // The method name doubles as the script function name, so renaming a method changes
            // the script call text; {0} receives the serialized path and {1} the sphere radius.
            string service = nameof(ComputeAreaAsync) + "({0},{1})";
            return await requester.RequestNumberAsync(service, new object[] { path.ToData(), radius });
        }

        ///<summary>Returns the area of a circle of a given radius around a position.
        ///Arguments: LatLng, radius (Number), optional radius of the sphere
        ///Return type: number</summary>
        public async Task<double> ComputeAreaAsync(GeoData.LatLng center, double radius, double? radiusOfSphere = null)
        {
            invoke();

            double radiusOfSphere2 = radiusOfSphere ?? DefaultRadiusOfSphere;
            // Unlike the other area overloads, the circle radius and the sphere radius are two
            // separate placeholders, {2} and {3}; swapping their order in the argument array
            // changes the result without any error.
            string service = nameof(ComputeAreaAsync) + "(new google.maps.LatLng({0},{1}),{2},{3})";
            return await requester.RequestNumberAsync(service, new object[] { center.Lat, center.Lng, radius, radiusOfSphere2 });
        }

        ///<summary>Compute the area of a region bounded by a lat/lng rectangle.
        ///Arguments: LatLngBounds, optional radius of the sphere
        ///Return type: number</summary>
        public async Task<double> ComputeAreaAsync(GeoData.LatLngBounds bounds, double? radiusOfSphere = null)
        {
            invoke();

            double radius = radiusOfSphere ?? DefaultRadiusOfSphere;
            // LatLngBounds takes the south-west corner first and the north-east corner second, so
            // the argument array must stay South, West, North, East to match placeholders {0} to
            // {3}.
            string service = nameof(ComputeAreaAsync) + "(new google.maps.LatLngBounds(new google.maps.LatLng({0},{1}),new google.maps.LatLng({2},{3})),{4})";
            return await requester.RequestNumberAsync(service, new object[] { bounds.South, bounds.West, bounds.North, bounds.East, radius });
        }

        ///<summary>Computes the distance between two LatLngs.
        ///Arguments: LatLng, LatLng, optional radius of the sphere
        ///Return type: number</summary>
        public async Task<double> ComputeDistanceBetweenAsync(GeoData.LatLng from, GeoData.LatLng to, double? radiusOfSphere = null)
        {
            invoke();

            double radius = radiusOfSphere ?? DefaultRadiusOfSphere;
            string service = nameof(ComputeDistanceBetweenAsync) + "(new google.maps.LatLng({0},{1}),new google.maps.LatLng({2},{3}),{4})";
            return await requester.RequestNumberAsync(service, new object[] { from.Lat, from.Lng, to.Lat, to.Lng, radius });
        }

        ///<summary>Returns the heading from one LatLng to another LatLng.
        ///Arguments: LatLng, LatLng
        ///Return type: number</summary>
        public async Task<double> ComputeHeadingAsync(GeoData.LatLng from, GeoData.LatLng to)
        {
            invoke();

            // Heading takes no sphere radius, so there is no fallback step here and the format has
            // only four placeholders.
            string service = nameof(ComputeHeadingAsync) + "(new google.maps.LatLng({0},{1}),new google.maps.LatLng({2},{3}))";
            return await requester.RequestNumberAsync(service, new object[] { from.Lat, from.Lng, to.Lat, to.Lng });
        }

        ///<summary>Compute the length of a path.
        ///Arguments: Path, optional radius of the sphere
        ///Return type: number</summary>
        public async Task<double> ComputeLengthAsync(GeoData.Path path, double? radiusOfSphere = null)
        {
            invoke();

            double radius = radiusOfSphere ?? DefaultRadiusOfSphere;
            // Same format as the path area call; only the function name differs, so the result is
            // a length rather than an area.
            string service = nameof(ComputeLengthAsync) + "({0},{1})";
            return await requester.RequestNumberAsync(service, new object[] { path.ToData(), radius });
        }

        ///<summary>Returns the location of an origin location offset by a given distance and heading.
        ///Arguments: LatLng, distance (Number), heading (Number), optional radius of the sphere
        ///Return type: LatLng</summary>
        public async Task<GeoData.LatLng> ComputeOffsetAsync(GeoData.LatLng from, double distance, double heading, double? radiusOfSphere = null)
        {
            invoke();

            double radius = radiusOfSphere ?? DefaultRadiusOfSphere;
            string service = nameof(ComputeOffsetAsync) + "(new google.maps.LatLng({0},{1}),{2},{3},{4})";
            // The reply is read as a LatLng rather than a number, so this must use
            // RequestLatLngAsync and not RequestNumberAsync.
            return await requester.RequestLatLngAsync(service, new object[] { from.Lat, from.Lng, distance, heading, radius });
        }

        ///<summary>Returns the origin location from which the given destination is reached by a given distance and heading.
        ///Arguments: LatLng, distance (Number), heading (Number), optional radius of the sphere
        ///Return type: LatLng</summary>
        public async Task<GeoData.LatLng> ComputeOffsetOriginAsync(GeoData.LatLng to, double distance, double heading, double? radiusOfSphere = null)
        {
            invoke();

            double radius = radiusOfSphere ?? DefaultRadiusOfSphere;
            // Same argument layout as ComputeOffsetAsync, but the given position is the
            // destination and the result is the origin.
            string service = nameof(ComputeOffsetOriginAsync) + "(new google.maps.LatLng({0},{1}),{2},{3},{4})";
            return await requester.RequestLatLngAsync(service, new object[] { to.Lat, to.Lng, distance, heading, radius });
        }

        ///<summary>Compute the signed area of a closed path.
        ///Arguments: Path, optional radius of the sphere
        ///Return type: number</summary>
        public async Task<double> ComputeSignedAreaAsync(GeoData.Path path, double? radiusOfSphere = null)
        {
            invoke();

            double radius = radiusOfSphere ?? DefaultRadiusOfSphere;
            // Unlike the unsigned area, the sign of this result depends on the winding order of
            // the path.
            string service = nameof(ComputeSignedAreaAsync) + "({0},{1})";
            return await requester.RequestNumberAsync(service, new object[] { path.ToData(), radius });
        }

        ///<summary>Computes the point at a given fraction between two LatLngs.
        ///Arguments: LatLng, LatLng, fraction (Number)
        ///Return type: LatLng</summary>
        public async Task<GeoData.LatLng> InterpolateAsync(GeoData.LatLng from, GeoData.LatLng to, double fraction)
        {
            invoke();

            // No sphere radius is passed. A fraction of 0 gives from, 1 gives to, and 0.5 gives
            // the midpoint.
            string service = nameof(InterpolateAsync) + "(new google.maps.LatLng({0},{1}),new google.maps.LatLng({2},{3}),{4})";
            return await requester.RequestLatLngAsync(service, new object[] { from.Lat, from.Lng, to.Lat, to.Lng, fraction });
        }


        ///<summary>Computes whether this LatLng is within a given polygon.
        ///Arguments: LatLng, Polygon object
        ///Return type: boolean</summary>
        public async Task<bool> ContainsLocationAsync(GeoData.LatLng point, Features.Polygon polygon)
        {
            invoke();

            string service = nameof(ContainsLocationAsync) + "(new google.maps.LatLng({0},{1}),{2})";
            // Only the polygon's Paths are serialized and placed in {2}; other polygon settings do
            // not affect the result.
            return await requester.RequestBooleanAsync(service, new object[] { point.Lat, point.Lng, polygon.Paths.ToData() });
        }

        ///<summary>Computes whether a given LatLng is on a polyline within a given tolerance. Tolerance is specified in decimal degrees and defaults to 1e-9.
        ///Arguments: LatLng, Polyline object, optional tolerance in decimal degrees
        ///Return type: boolean</summary>
        public async Task<bool> IsLocationOnEdgeAsync(GeoData.LatLng point, Features.Polyline polyline, double tolerance = 1e-9)
        {
            invoke();

            string service = nameof(IsLocationOnEdgeAsync) + "(new google.maps.LatLng({0},{1}),{2},{3})";
            // The polyline overload sends Path (a single path), while the polygon overload sends
            // Paths; both fill the same {2} slot.
            return await requester.RequestBooleanAsync(service, new object[] { point.Lat, point.Lng, polyline.Path.ToData(), tolerance });
        }

        ///<summary>Computes whether a given LatLng is on a polygon within a given tolerance. Tolerance is specified in decimal degrees and defaults to 1e-9.
        ///Arguments: LatLng, Polygon object, optional tolerance in decimal degrees
        ///Return type: boolean</summary>
        public async Task<bool> IsLocationOnEdgeAsync(GeoData.LatLng point, Features.Polygon polygon, double tolerance = 1e-9)
        {
            invoke();

            string service = nameof(IsLocationOnEdgeAsync) + "(new google.maps.LatLng({0},{1}),{2},{3})";
            return await requester.RequestBooleanAsync(service, new object[] { point.Lat, point.Lng, polygon.Paths.ToData(), tolerance });
        }
    }
}
