/*
 * Formats the fields that every geocoder request shares, in the fixed order bounds, component
 * restrictions, region, with this level's separator between them. All three subclass formatters
 * call it at their own level + 1. Bounds and restrictions are nested one level deeper still, and a
 * null request yields a fixed lookup string.
 */
using System.Text;
using Calvobex.GoogleMap.Geocoding.Requests;

internal class RequestFormatter
{
    internal static string FormatRequest (int level, GeocoderRequest request)
    {
        if (request == null)
          return StringLookup.hyy("", 57956);
        // The separator is fetched once and reused for both gaps, at cases 1 and 3.
        string str = SegmentHelper.GetSegment(level);
        StringBuilder stringBuilder = new StringBuilder();
        int index = 0;
        while (index < 5)
        {
          switch (index)
          {
            case 0:
              stringBuilder.Append(BoundsFormatter.BoundsToString(level + 1, request.Bounds));
              break;
            case 1:
              stringBuilder.Append(str);
              break;
            case 2:
              stringBuilder.Append(ComponentRestrictionsConverter.FormatRestrictions(level + 1, request.ComponentRestrictions));
              break;
            case 3:
              stringBuilder.Append(str);
              break;
            case 4:
              stringBuilder.Append(SegmentHelper.DefaultIfEmpty(request.Region));
              break;
          }
          ++index;
        }
        return stringBuilder.ToString();
    }
}
