/*
 * Holds an ordered list of LatLng points, compares it element by element and hashes it in order.
 * The list constructor and the LatLngs property share the caller's list rather than a copy. The
 * internal binding constructors start with an empty list and only run or queue the script. Each
 * Initialize call removes the instance from SerializationCollection, turns each point into lat,lng
 * text and then sets the list to null.
 */
using Calvobex.GoogleMap.JavaScript;
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Threading.Tasks;

namespace Calvobex.GoogleMap.GeoData
{
	public class Path : WebMessage
    {
        #region Variables

		private List<LatLng> _latLngs;

		#endregion

		#region Properties

		public List<LatLng> LatLngs
		{
			get => _latLngs;
			private set => _latLngs = value;
		}

		#endregion

		#region Constructors

		public Path()
		{
			_latLngs = new List<LatLng>();
		}
        public Path(List<LatLng> latLngs)
        {
			// Stores the given list itself, so later changes the caller makes appear in this path;
			// a null list is accepted as is.
			_latLngs = latLngs;
        }

        #region Internals

        internal Path(string binding, string containerPath)
        {
            // No points are parsed from binding, so the list stays empty.
            _latLngs = new List<LatLng>();
            InitializeBinding(binding, containerPath);
        }
        internal Path(string binding, uint mapId) : this(binding, MapRegistry.GetContainerPath(mapId)) { }
        internal Path(string binding) : this(binding, MapRegistry.DefaultContainerPath) { }

        private void InitializeBinding(string binding, string containerPath)
        {
            var script = GetInitializeScript(binding, containerPath);
            async Task execute()
            {
                if (!await Map.EvaluateJavaScriptAsync(script))
                {
                    Debug.WriteLine("Binding variable Path initialization failed.");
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

        public void Clear()
		{
			LatLngs.Clear();
		}

		public override bool Equals(object obj)
		{
			if (ReferenceEquals(obj, null)) return false;

			if (obj.GetType() == GetType())
			{
				var path = (Path)obj;
				// The null-conditional counts make a null list differ from an empty one; two null
				// lists or two empty lists are equal at the next line.
				if (_latLngs?.Count != path._latLngs?.Count) return false;
				var path1LatLngs = _latLngs;
				var path2LatLngs = path._latLngs;
				if (path1LatLngs?.Count == path2LatLngs?.Count && (path1LatLngs?.Count ?? 0) == 0) return true; // Both empty, so equal.

				// Points are compared by index, so with equal counts [(1,2),(3,4)] and
				// [(3,4),(1,2)] differ.
				for (int i = 0, n = path1LatLngs.Count; i < n; ++i)
				{
					var latLng = path1LatLngs[i];
					if (!latLng.Equals(path2LatLngs[i])) return false;
				}
				for (int i = 0, n = path2LatLngs.Count; i < n; ++i)
				{
					var latLng = path2LatLngs[i];
					if (!latLng.Equals(path1LatLngs[i])) return false;
				}
				return true;
			}
			return false;
		}

		public override int GetHashCode()
		{
			unchecked
			{
				int result = 0;
				// An order-dependent fold that multiplies by 397 and XORs in the next point's
				// hash.
				for(int i = 0, n = _latLngs.Count; i < n; ++i)
				{
					var latLng = _latLngs[i];
					result *= 397;
					result ^= latLng.GetHashCode();
				}
				return result;
			}
		}

		public override string ToString()
		{
			// Points (1,2) and (3,4) print as [1,2; 3,4]; a null list prints as [].
			return $"[{string.Join("; ", _latLngs ?? new List<LatLng>())}]";
		}

        #region Internals

        internal string Initialize(string variableName)
        {
            // The finally block nulls the list even when building the script throws, so after any
            // Initialize call LatLngs returns null.
            try
            {
                SerializationCollection.Remove(this);
                // An empty list passes null coordinates to the script builder instead of an empty
                // array.
                var coordinates = _latLngs.Count == 0 ? null : new string[_latLngs.Count];
                if (coordinates != null) for (int i = 0, n = _latLngs.Count; i < n; ++i) coordinates[i] = _latLngs[i].ToString();

                return GetInitializeScript(variableName, coordinates);
            }
            finally { _latLngs = null; }
        }
        internal override string Initialize(uint mapId)
        {
            try
            {
                SerializationCollection.Remove(this);
                var coordinates = _latLngs.Count == 0 ? null : new string[_latLngs.Count];
                if (coordinates != null) for (int i = 0, n = _latLngs.Count; i < n; ++i) coordinates[i] = _latLngs[i].ToString();

                return GetInitializeScript(Format.VariableName(WebMessageType.Path) + mapId, coordinates);

            }
            finally { _latLngs = null; }
        }
        internal string Initialize()
        {
            return Initialize(Format.VariableName(WebMessageType.Path));
        }

        #endregion

        #endregion
    }
}
