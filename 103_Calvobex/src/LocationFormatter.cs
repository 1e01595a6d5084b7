/*
 * Picks the formatter for an ILocation by its runtime type: addresses go to AddressFormatter
 * without the level, and lat/lng locations go to LatLngLocationFormatter with it.
 */
using Calvobex.GoogleMap.Directions.Request;

internal class LocationFormatter {
    internal static string FormatLocation(int level, ILocation location) {
        AddressLocation address = location as AddressLocation;
        LatLngLocation latLng = location as LatLngLocation;
        if (address != null) {
            return AddressFormatter.FormatAddress(address);
        }
        if (latLng != null) {
            return LatLngLocationFormatter.FormatLatLngLocation(level, latLng);
        }
        // Reached both for null and for any ILocation that is neither type.
        return StringLookup.hyy("", 61027);
    }
}
