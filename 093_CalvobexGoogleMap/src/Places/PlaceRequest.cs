/*
 * Base for place lookups that keeps an optional result language taken from a culture choice,
 * offers static checks for radius and location bias, and serializes the shared attributes.
 * Subclasses implement Validate, and a bias object can be turned into a "rectangle:" or "circle:"
 * parameter string.
 */
using System;
using System.Globalization;
using System.Linq;
using Calvobex.GoogleMap.Cultures;
using Calvobex.GoogleMap.Data;
using Calvobex.GoogleMap.GeoData;
using Calvobex.GoogleMap.JavaScript;

namespace Calvobex.GoogleMap.Places
{
	public abstract class PlaceRequest : WebMessage
	{
		/// <summary>
		/// Maximum search radius in meters: 50,000 km
		/// </summary>
		public static readonly double MaxRadiusInMeters = 50000000;

		public string Language { get; private set; }

		/// <summary>
		/// The range is closed, so both 0 and exactly MaxRadiusInMeters pass.
		/// </summary>
		public static void ValidateRadius(double radius)
		{
			Expression.VerifyArgument(radius <= MaxRadiusInMeters && radius >= 0, nameof(radius), "The radius must be between 0 and " + PlaceRequest.MaxRadiusInMeters);
		}

		/// <summary>
		/// A null bias passes unchecked; otherwise only the two bias types are accepted.
		/// </summary>
		public static void ValidateLocationBias(object locationBias)
		{
			if (locationBias != null)
			{
				Expression.VerifyArgument(locationBias is LatLngBounds || locationBias is LocationBiasCircle, nameof(locationBias), "The location bias must by either a ViewBox (rectangle) or a MapCircle (circle area)");
			}
		}

		public abstract void Validate();

		protected PlaceRequest(ECultureType? preferredCultureInResults)
		{
			if (preferredCultureInResults != null)
			{
				Language = preferredCultureInResults.Value.AsString();
			}
			else
			{
				Language = null;
			}
		}

		internal static string locationBiasToParameterValue(object locationBias)
		{
			if (locationBias is LatLngBounds viewBox)
			{
				return string.Format(CultureInfo.InvariantCulture, "rectangle:{0},{1}|{2},{3}", viewBox.South, viewBox.West, viewBox.North, viewBox.East);
			}
			if (!(locationBias is LocationBiasCircle circle))
			{
				throw new ArgumentException("Invalid type: see API documentation");
			}
			// Same bound as MaxRadiusInMeters, written as a literal.
			if (circle.Radius < 0.0 || circle.Radius > 50000000.0)
			{
				throw new ArgumentOutOfRangeException("The bias circle radius must be between 0 and " + 50000000L);
			}
			return string.Format(CultureInfo.InvariantCulture, "circle:{0}@{1},{2}", circle.Radius, circle.Center.Lat, circle.Center.Lng);
		}

		internal override string toAttributeCollection(uint level)
		{
			bool flag;
			bool flag2;
			bool flag3;
			// Language is appended only when set, and each boolean attribute only when the builder
			// reports its matching out flag.
			dynamic attributeBuilder = WebMessage.createAttributeBuilder(out flag, out flag2, out flag3);
			if (Language != null)
			{
				attributeBuilder.Append((ushort)62, 506, Language);
			}
			if (flag2)
			{
				attributeBuilder.Append((ushort)291, 761, true);
			}
			if (flag3)
			{
				attributeBuilder.Append((ushort)94, 555, true);
			}
			return attributeBuilder.ToString();
		}
	}
}
