/*
 * Pairs a center LatLng with a radius, compared by value and printed as an object-literal-style
 * string.
 */
using System;
using Calvobex.GoogleMap.JavaScript;

namespace Calvobex.GoogleMap.GeoData
{
	public class LocationBiasCircle : WebMessage
	{
        #region Properties

		public LatLng Center { get; set; }
		public double Radius { get; set; }

		#endregion

		#region Constructors

		public LocationBiasCircle(LatLng center, double radius)
		{
			Center = center;
			Radius = radius;
		}

		#endregion

		#region Methods

		public override bool Equals(object obj)
		{
			if (ReferenceEquals(null, obj)) return false;
			if (obj.GetType() != GetType()) return false;
			var circle = (LocationBiasCircle)obj;
			// Center goes through object.Equals, so two null centers match, and Radius uses
			// double.Equals, under which NaN equals NaN.
			return Equals(Center, circle.Center) && Radius.Equals(circle.Radius);
		}

		public override int GetHashCode()
		{
			unchecked
			{
				int result = 0;
				// Each step adds 397 before the XOR, giving ((397 ^ centerHash) + 397) ^
				// radiusHash.
				result = (result + 397) ^ Center.GetHashCode();
				result = (result + 397) ^ Radius.GetHashCode();
				return result;
			}
		}

		public override string ToString()
		{
			return $"{{center: {{lat: {Center.Lat}, lng: {Center.Lng}}}, radius: {Radius} }}";
		}

        #endregion
    }
}
