// Checks of the requests' values (the component's helpers, not in the repository; written from their callers).
using System;
using Calvobex.GoogleMap.GeoData;

namespace Calvobex.GoogleMap.Geocodings.Requests.Validators
{
    internal static class Guard
    {
        internal static void NullOrEmpty(string value, string name)
        {
            if (string.IsNullOrEmpty(value)) throw new ArgumentException(name + " is null or empty.", name);
        }

        /// <summary>A location must be a latitude of -90..90 and a longitude of -180..180.</summary>
        internal static void Validate(this LatLng location)
        {
            if (location == null) throw new ArgumentNullException(nameof(location));
            if (Math.Abs(location.Lat) > 90 || Math.Abs(location.Lng) > 180) throw new ArgumentOutOfRangeException(nameof(location), location.ToString());
        }
    }
}

namespace Calvobex.GoogleMap.Data
{
    internal static class NullAssertion
    {
        internal static void IsNotNull(object value, string name)
        {
            if (value == null) throw new ArgumentNullException(name);
        }
    }
}
