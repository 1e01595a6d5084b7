/*
 * Turns vehicle type names from map replies into EVehicleType values.
 */
using System.Collections.Generic;

namespace Calvobex.GoogleMap.Directions
{
  internal static class VehicleUtils
  {
    /// <summary>
    /// The keys are taken from entries 90 to 94 of ojgpk.clptl, in the order shown.
    /// </summary>
    private static readonly Dictionary<string, EVehicleType> VehicleTypes = new Dictionary<string, EVehicleType>()
    {
      {
        ojgpk.clptl[90],
        EVehicleType.Bus
      },
      {
        ojgpk.clptl[92],
        EVehicleType.CommuterTrain
      },
      {
        ojgpk.clptl[91],
        EVehicleType.HeavyRail
      },
      {
        ojgpk.clptl[93],
        EVehicleType.Subway
      },
      {
        ojgpk.clptl[94],
        EVehicleType.Tram
      }
    };

    internal static EVehicleType FromJavaScript(string vehicleType)
    {
      // Throws KeyNotFoundException for any name that isn't one of those five keys.
      return VehicleUtils.VehicleTypes[vehicleType];
    }
  }
}
