using System;

namespace Calvobex.GoogleMap.Directions
{
  internal static class TransitUtils
  {
    /// <summary>
    /// Order must match the ETransitRoutePreference values, because ToJavaScript indexes this array
    /// by the enum's integer value.
    /// </summary>
    private static readonly string[] RoutePreferenceNames = new string[2]
    {
      "LESS_WALKING",
      "FEWER_TRANSFERS"
    };

    internal static string ToJavaScript(ETransitRoutePreference preference)
    {
      return EnumUtils.ToJavaScript((int) preference, TransitUtils.RoutePreferenceNames);
    }

    /// <summary>
    /// The upper-case names this class writes out are mapped back by their position in
    /// RoutePreferenceNames; other values are parsed as the C# member names.
    /// </summary>
    internal static ETransitRoutePreference FromJavaScript(string preference)
    {
      int index = Array.IndexOf(TransitUtils.RoutePreferenceNames, preference);
      if (index >= 0)
        return (ETransitRoutePreference) index;
      return (ETransitRoutePreference) Enum.Parse(typeof (ETransitRoutePreference), preference);
    }
  }
}
