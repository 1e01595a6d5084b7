/*
 * Returns the address text of an AddressLocation, or a looked-up fallback string when the location
 * is null.
 */
using Calvobex.GoogleMap.Directions.Request;
using System.Linq;

internal class AddressFormatter
{
    internal static string FormatAddress(AddressLocation address)
    {
        if (address == null)
            return StringLookup.Get("", 59391);
        return SegmentHelper.DefaultIfEmpty(address.Address);
    }
}
