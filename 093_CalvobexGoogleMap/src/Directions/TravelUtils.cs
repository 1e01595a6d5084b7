/*
 * Maps travel modes to and from the upper-case names used by the map script.
 */
using System.Collections.Generic;

namespace Calvobex.GoogleMap.Directions
{
  internal static class TravelUtils
  {
    private static readonly string[] Names = new string[4]
    {
      "DRIVING",
      "WALKING",
      "BICYCLING",
      "TRANSIT"
    };
    private static readonly Dictionary<string, ETravelMode> Modes = new Dictionary<string, ETravelMode>()
    {
      {
        "DRIVING",
        ETravelMode.Driving
      },
      {
        "WALKING",
        ETravelMode.Walking
      },
      {
        "BICYCLING",
        ETravelMode.Bicycling
      },
      {
        "TRANSIT",
        ETravelMode.Transit
      }
    };

    internal static string ToJavaScript(ETravelMode mode)
    {
      return EnumUtils.ToJavaScript((int) mode, TravelUtils.Names);
    }

    internal static ETravelMode FromJavaScript(string mode)
    {
      // The lookup is exact and case-sensitive, and a name outside the four keys throws
      // KeyNotFoundException. This dictionary must stay in step with the order of the Names array.
      return TravelUtils.Modes[mode];
    }
  }
}
