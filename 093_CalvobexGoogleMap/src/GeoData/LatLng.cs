/*
 * Holds a latitude/longitude pair that is compared, hashed and printed by value, and turns it into
 * JavaScript initialization scripts. The public constructors only set the two numbers. The
 * internal constructors take a binding string and parse coordinates from it when they can. They
 * then run the generated script at once or queue it until JavaScript is active. The Initialize
 * methods first capture the numbers as invariant-culture lat,lng text and then reset the instance
 * to 0, 0.
 */
using Calvobex.GoogleMap.JavaScript;
using System.Threading.Tasks;
using System;
using System.Diagnostics;
using System.Globalization;

namespace Calvobex.GoogleMap.GeoData
{
	public class LatLng : WebMessage
	{
		#region Properties

		public double Lat { get; set; }

		public double Lng { get; set; }

		#endregion

		#region Constructors

		/// <summary>
		/// Constructs a latitude/longitude value of 0, 0.
		/// </summary>
		public LatLng()
		{
			Lat = 0.0;
			Lng = 0.0;
		}
		/// <summary>
		/// Constructs a latitude/longitude value.
		/// </summary>
		public LatLng(double lat, double lng)
		{
			Lat = lat;
			Lng = lng;
		}
		/// <summary>
		/// Constructs a LatLng instance from another LatLng.
		/// </summary>
		public LatLng(LatLng latLng)
		{
			Lat = latLng.Lat;
			Lng = latLng.Lng;
		}

		#region Internals

		internal LatLng(string binding, string containerPath)
		{
			InitializeBinding(binding, containerPath);
		}
		/// <summary>
		/// Resolves the map id to its container path through MapRegistry, then follows the
		/// string-path constructor.
		/// </summary>
		internal LatLng(string binding, uint mapId) : this(binding, MapRegistry.GetContainerPath(mapId)) { }
		internal LatLng(string binding) : this(binding, MapRegistry.DefaultContainerPath) { }

		#endregion

		#endregion

		#region Methods

		public override bool Equals(object obj)
		{
			if (ReferenceEquals(obj, null)) return false;
			if (obj is LatLng latLng)
			{
				// Any LatLng-derived object, such as WeightedLatLng, matches here on Lat and Lng
				// alone; with == a NaN coordinate never matches, and 0.0 matches -0.0.
				return Lat == latLng.Lat && Lng == latLng.Lng;
			}
			return false;
		}

		public override int GetHashCode()
		{
			unchecked
			{
				// Because the result starts at 0, the first multiply has no effect, so the hash
				// works out to Lat.GetHashCode() * 397 ^ Lng.GetHashCode(), wrapping on overflow.
				var result = 0;
				result *= 397;
				result ^= Lat.GetHashCode();
				result *= 397;
				result ^= Lng.GetHashCode();
				return result;
			}
		}

		public override string ToString()
		{
			return FormattableString.Invariant($"{Lat},{Lng}");
		}

		#endregion

		#region Internals

		internal string Initialize(string variableName)
		{
			var asset = Lat.ToString(CultureInfo.InvariantCulture) + "," + Lng.ToString(CultureInfo.InvariantCulture);
			// The asset text is built before this line, so the reset does not touch it; afterwards
			// the instance reads 0, 0.
			Lat = Lng = 0.0;
			return GetInitializeScript(variableName, asset);
		}
		internal override string Initialize(uint mapId)
		{
			var asset = Lat.ToString(CultureInfo.InvariantCulture) + "," + Lng.ToString(CultureInfo.InvariantCulture);
			Lat = Lng = 0.0;
			return GetInitializeScript(Format.VariableName(WebMessageType.LatLng) + mapId, asset);
		}
		internal string Initialize()
		{
			return Initialize(Format.VariableName(WebMessageType.LatLng));
		}
		private void InitializeBinding(string binding, string containerPath)
		{
			var successful = Utility.ParseCoordinate(binding, out var lat, out var lng);
			var script = GetInitializeScript(binding, containerPath);
			// Lat and Lng change only when binding parses as a coordinate; otherwise they keep the
			// defaults.
			if (successful)
			{
				Lat = lat;
				Lng = lng;
			}
			// A constructor cannot await, so the evaluation task is handed to
			// SafeHandleAsyncMethod; while JavaScript is not active yet, the script is queued
			// instead.
			async Task execute()
			{
				if (!await Map.EvaluateJavaScriptAsync(script))
				{
					Debug.WriteLine("Binding variable LatLng initialization failed.");
				}
			}
			if (Utility.IsJavaScriptActive)
			{
				Utility.SafeHandleAsyncMethod(execute());
			}
			else
			{
				Utility.EnqueueScript(script);
			}
		}

		#endregion
	}
}
