/*
 * Extends LatLng with a Weight that takes part in equality, hashing and the string form.
 */
using System;

namespace Calvobex.GoogleMap.GeoData
{
    public class WeightedLatLng : LatLng
    {
        #region Properties

        public double Weight { get; set; }

        #endregion

        #region Constructors

		public WeightedLatLng(double lat, double lng, double weight) : base(lat, lng)
        {
            Weight = weight;
		}

		public WeightedLatLng(WeightedLatLng weightedLatLng) : base(weightedLatLng)
        {
            Weight = weightedLatLng.Weight;
		}

		#endregion

		#region Methods

		public override bool Equals(object obj)
		{
			if (ReferenceEquals(null, obj)) return false;
			if (GetType() != obj.GetType()) return false;
			var other = (WeightedLatLng)obj;
			// Needs the exact same runtime type, equal Lat and Lng from the base check, and an
			// equal Weight under double.Equals.
			return base.Equals(other) && Weight.Equals(other.Weight);
		}

		public override int GetHashCode()
		{
			unchecked
			{
				int result = 0;
				result = (result + 397) ^ base.GetHashCode();
				result = (result + 397) ^ Weight.GetHashCode();
				return result;
			}
		}
		public override string ToString()
		{
			// For (1, 2) with weight 0.5 this gives 1,2, weight: 0.5, with the weight in the
			// current culture.
			return $"{base.ToString().Trim('{', '}')}, weight: {Weight}";
		}
#endregion
    }
}
