/*
 * Represents a rectangular area as two LatLng corners, southwest and northeast, with North, South,
 * East and West reading and writing their coordinates. Values go in through the constructors or
 * the side setters and come out as copies of the corners, so callers never hold the internal
 * objects. The internal constructors parse the four sides from a binding string and run or queue
 * the generated script. The Initialize methods remove the instance from SerializationCollection
 * and then build a script from the two corners.
 */
using Calvobex.GoogleMap.JavaScript;
using System;
using System.Diagnostics;
using System.Threading.Tasks;

namespace Calvobex.GoogleMap.GeoData
{
	public class LatLngBounds : WebMessage
    {
        #region Variables

		/// <summary>
		/// Every constructor creates both corners and they are never replaced; the side properties
		/// change them in place.
		/// </summary>
		private readonly LatLng _northEast;
		private readonly LatLng _southWest;

        #endregion

        #region Properties

		public double East
		{
			get => _northEast.Lng;
			set => _northEast.Lng = value;
		}
		public double North
		{
			get => _northEast.Lat;
			set => _northEast.Lat = value;
		}
		public double South
		{
			get => _southWest.Lat;
			set => _southWest.Lat = value;
		}
		public double West
		{
			get => _southWest.Lng;
			set => _southWest.Lng = value;
		}

		#endregion

		#region Constructors

		public LatLngBounds()
		{
			_southWest = new LatLng(0, 0);
			_northEast = new LatLng(0, 0);
		}

		public LatLngBounds(double south, double west, double north, double east)
		{
			_southWest = new LatLng(south, west);
			_northEast = new LatLng(north, east);
		}

		/// <summary>
		/// Copies each corner into a new LatLng, so the new bounds shares no corner object with the
		/// source.
		/// </summary>
		public LatLngBounds(LatLngBounds latLngBounds)
		{
			_southWest = new LatLng(latLngBounds._southWest);
			_northEast = new LatLng(latLngBounds._northEast);
		}

        #region Internals

        internal LatLngBounds(string binding, string containerPath)
        {
            // Parse fills all four sides from binding without a success check, and the script is
            // built and dispatched before the corners exist.
            InitializeBinding(binding, containerPath, out var south, out var west, out var north, out var east);
            _southWest = new LatLng(south, west);
            _northEast = new LatLng(north, east);
        }
        internal LatLngBounds(string binding, uint mapId) : this(binding, MapRegistry.GetContainerPath(mapId)) { }
        internal LatLngBounds(string binding) : this(binding, MapRegistry.DefaultContainerPath) { }

        private static void InitializeBinding(string binding, string containerPath, out double south, out double west, out double north, out double east)
        {
            Parse(binding, out south, out west, out north, out east);
            var script = GetInitializeScript(binding, containerPath);
            // When JavaScript is active the evaluation runs without being awaited; otherwise the
            // script waits in the Utility queue.
            async Task execute()
            {
                if (!await Map.EvaluateJavaScriptAsync(script))
                {
                    Debug.WriteLine("Binding variable LatLngBounds initialization ***failed***.");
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

		#endregion

		#region Methods

		public LatLng GetNorthEast()
		{
			// Changing the returned LatLng leaves this bounds unchanged.
			return new LatLng(_northEast); // Copy values
		}

		public LatLng GetSouthWest()
		{
			return new LatLng(_southWest); // Copy values
		}

		public override bool Equals(object obj)
		{
			if (ReferenceEquals(null, obj)) return false;
			// The runtime types must match exactly; the corners are then compared through
			// LatLng.Equals, which matches on Lat and Lng.
			if (GetType() != obj.GetType()) return false;
			var bounds = (LatLngBounds)obj;
			return Equals(_northEast, bounds._northEast) && Equals(_southWest, bounds._southWest);
		}

		public override int GetHashCode()
		{
			unchecked
			{
				// Works out to northEastHash * 397 ^ southWestHash, with overflow wrapping.
				int result = 0;
				result *= 397;
				result ^= _northEast.GetHashCode();
				result *= 397;
				result ^= _southWest.GetHashCode();
				return result;
			}
        }

        public override string ToString()
        {
			// Unlike Initialize, this uses the current culture for numbers; bounds from 1,2 to 3,4
			// print as {southwest: {lat: 1, lng: 2}, northeast: {lat:3, lng:4}}.
			return $"{{southwest: {{lat: {_southWest.Lat}, lng: {_southWest.Lng}}}, northeast: {{lat:{_northEast.Lat}, lng:{_northEast.Lng}}}}}";
		}

        #region Internals

        internal string Initialize(string variableName)
        {
            SerializationCollection.Remove(this);
            // The southwest corner is always the first vertex and the northeast corner the second,
            // each as invariant lat,lng text such as 1.5,2.
            var vert1 = FormattableString.Invariant($"{_southWest.Lat},{_southWest.Lng}");
            var vert2 = FormattableString.Invariant($"{_northEast.Lat},{_northEast.Lng}");
            return GetInitializeScript(variableName, vert1, vert2);
        }
        internal override string Initialize(uint mapId)
        {
            SerializationCollection.Remove(this);
            var vert1 = FormattableString.Invariant($"{_southWest.Lat},{_southWest.Lng}");
            var vert2 = FormattableString.Invariant($"{_northEast.Lat},{_northEast.Lng}");
            // The variable name is the LatLngBounds base name followed by the map id, for example
            // the base name plus 3 for map 3.
            return GetInitializeScript(Format.VariableName(WebMessageType.LatLngBounds) + mapId, vert1, vert2);
        }
        internal string Initialize()
        {
            SerializationCollection.Remove(this);
            return Initialize(Format.VariableName(WebMessageType.LatLngBounds));
        }
        #endregion

        #endregion
    }
}
