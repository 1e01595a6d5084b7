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
      return clpru.closz((int) preference, TransitUtils.RoutePreferenceNames);
    }

    /// <summary>
    /// Enum.Parse matches the C# member names, so it throws when given the upper-case names this
    /// class writes out.
    /// </summary>
    internal static ETransitRoutePreference FromJavaScript(string preference)
    {
      return (ETransitRoutePreference) Enum.Parse(typeof (ETransitRoutePreference), preference);
    }
  }
}
