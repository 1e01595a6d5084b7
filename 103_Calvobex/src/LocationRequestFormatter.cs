/*
 * Serializes a location geocoding request: the LatLng formatted one level deeper, then the
 * separator for this level, then the shared base-request fields via RequestFormatter, also one
 * level deeper. A null request yields a fixed lookup string.
 */
using System.Text;
using Calvobex.GoogleMap.Geocoding.Requests;

internal class LocationRequestFormatter
{
    internal static string FormatLocationRequest(int level, GeocoderLocationRequest request)
    {
        if (request == null)
          return StringLookup.hyy("", 58522);
        StringBuilder stringBuilder = new StringBuilder();
        int index = 0;
        while (index < 3)
        {
          switch (index)
          {
            case 0:
              // Unlike the address and place id formatters, this first field is formatted at level
              // + 1 rather than appended as plain text.
              stringBuilder.Append(CoordinateFormatter.LatLngToString(level + 1, request.Location));
              break;
            case 1:
              stringBuilder.Append(SegmentHelper.GetSegment(level));
              break;
            case 2:
              stringBuilder.Append(RequestFormatter.FormatRequest(level + 1, request));
              break;
          }
          ++index;
        }
        return stringBuilder.ToString();
    }
}
