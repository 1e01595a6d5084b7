/*
 * Serializes an address geocoding request into one string: the address text, then the separator
 * for this level, then the shared base-request fields, which RequestFormatter formats one level
 * deeper. A null request yields a fixed lookup string instead.
 */
using System.Text;
using Calvobex.GoogleMap.Geocoding.Requests;

internal class AddressRequestFormatter
{
    internal static string FormatAddressRequest (int level, GeocoderAddressRequest request)
    {
        if (request == null)
          return StringLookup.hyy("", 58301);
        StringBuilder stringBuilder = new StringBuilder();
        int index = 0;
        while (index < 3)
        {
          switch (index)
          {
            case 0:
              stringBuilder.Append(SegmentHelper.DefaultIfEmpty(request.Address));
              break;
            case 1:
              stringBuilder.Append(SegmentHelper.GetSegment(level));
              break;
            case 2:
              // Using level + 1 keeps the nested fields' separators distinct from the one placed
              // just before them.
              stringBuilder.Append(RequestFormatter.FormatRequest(level + 1, request));
              break;
          }
          ++index;
        }
        return stringBuilder.ToString();
    }
}
