using Calvobex.GoogleMap.GeoData;

namespace Calvobex.GoogleMap.Places
{
	/// <summary>Constraints which define location bias. See <see href="https://developers.google.com/maps/documentation/places/web-service/search-text#location-bias"/> for information on location bias.</summary>
	public class LocationBias
	{
		/// <summary>Gets the latitude and longitude of the point to search near.</summary>
		internal LatLng Point { get; private set; }

		/// <summary>Gets the bounding rectangle to search inside</summary>
		internal LatLngBounds Bounds { get; private set; }

		/// <summary>Gets the latitude and longitude, this point defines the center of the circle.</summary>
		internal LatLng Center { get; private set; }

		/// <summary>Gets the radius of the area to search (in meters, from 0.0 to 50000.0).</summary>
		internal double Radius { get; private set; }

		/// <summary>Initializes a new instance of the <see cref="LocationBias"/> class.</summary>
		public LocationBias(LatLng latLng)
		{
			// Radius keeps its default of 0 here and in the bounds constructor, so it only carries
			// meaning alongside Center.
			Center = null;
			Point = latLng;
			Bounds = null;
		}

		/// <summary>Initializes a new instance of the <see cref="LocationBias"/> class.</summary>
		public LocationBias(LatLngBounds bounds)
		{
			Center = null;
			Point = null;
			Bounds = bounds;
		}

		/// <summary>Initializes a new instance of the <see cref="LocationBias"/> class.</summary>
		/// <param name="center">The center of the circle containing the location area to search.</param>
		/// <param name="radius">The radius of the area to search (in meters, from 0.0 to 50000.0).</param>
		public LocationBias(LatLng center, double radius)
		{
			// Exactly one of Center, Point or Bounds is non-null per constructor, which tells a
			// reader which kind of bias this instance holds.
			Center = center;
			Point = null;
			Bounds = null;

			// Radius is stored as given and not checked against the documented 0 to 50000 meter
			// range.
			Radius = radius;
		}
	}
}
