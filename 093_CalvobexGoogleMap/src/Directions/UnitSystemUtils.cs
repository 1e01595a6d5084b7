using System;

namespace Calvobex.GoogleMap.Directions
{
  internal static class UnitSystemUtils
  {
    private static readonly string[] Names = new string[2]
    {
      "METRIC",
      "IMPERIAL"
    };

    internal static string ToJavaScript(EUnitSystem unitSystem)
    {
      return EnumUtils.ToJavaScript((int) unitSystem, UnitSystemUtils.Names);
    }

    internal static EUnitSystem FromJavaScript(string unitSystem)
    {
      // Returns the name's position in Names, so METRIC gives 0. An unknown or differently cased
      // name gives -1, which is cast to EUnitSystem without an exception.
      return (EUnitSystem) Array.IndexOf(UnitSystemUtils.Names, unitSystem);
    }
  }
}
