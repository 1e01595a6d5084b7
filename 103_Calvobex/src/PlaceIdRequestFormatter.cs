using System.Text;
using Calvobex.GoogleMap.Geocoding.Requests;

internal class PlaceIdRequestFormatter
{
    internal static string FormatPlaceIdRequest (int level, GeocoderPlaceIdRequest request)
    {
        if (request == null)
          return StringLookup.hyy("", 58088);
        StringBuilder stringBuilder = new StringBuilder();
        int index = 0;
        while (index < 3)
        {
          switch (index)
          {
            case 0:
              stringBuilder.Append(SegmentHelper.DefaultIfEmpty(request.PlaceId));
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
