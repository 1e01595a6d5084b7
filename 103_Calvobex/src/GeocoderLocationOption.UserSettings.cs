/*
 * Reads the part as a nullable integer and casts it to the location option, returning null when no
 * integer is read.
 */
using Calvobex.GoogleMap.Geocoding;

internal class LocationTypeParser
{

    internal static GeocoderLocationOption? ParseLocationType(string Item)
    {
        int? nullable = SegmentHelper.ParseNullableInt(Item);
        bool flag = nullable.HasValue == false;
        return flag ? ((GeocoderLocationOption?)null) : ((GeocoderLocationOption)nullable.Value);
    }
}
