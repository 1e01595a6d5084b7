/*
 * Adds a numeric weight to a LatLng point, so two points are equal only when both the base
 * coordinates and the weight match.
 */
using System;
using System.Diagnostics;

namespace Calvobex.GoogleMap.GeoData
{
	public class WeightedLatLng : LatLng
	{
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private double del;

		public double Weight
		{
			get
			{
				return del;
			}
			set
			{
				del = value;
			}
		}

		public override bool Equals(object obj)
		{
			WeightedLatLng weightedLatLng = obj as WeightedLatLng;
			if (weightedLatLng == null)
			{
				return false;
			}
			if (!base.Equals(weightedLatLng))
			{
				return false;
			}
			// double.Equals treats NaN as equal to NaN, unlike ==, so two points with NaN weights
			// still compare equal.
			if (!Weight.Equals(weightedLatLng.Weight))
			{
				return false;
			}
			return true;
		}

		public override int GetHashCode()
		{
			int hashCode = base.GetHashCode();
			double weight = Weight;
			// XOR of the base hash and the weight hash stays consistent with Equals, because equal
			// objects have equal parts.
			return hashCode ^ weight.GetHashCode();
		}

		public WeightedLatLng(double lat, double lng, double weight)
			: base(lat, lng)
		{
			Weight = weight;
		}

		public WeightedLatLng(WeightedLatLng weightedLatLng)
			: base(weightedLatLng)
		{
			Weight = weightedLatLng.Weight;
		}
	}
}
