/*
 * Maps ETransitMode values to upper-case mode names and back, using the enum's integer value as an
 * index into one fixed name array.
 */
using System;
using System.Security;
namespace Calvobex.GoogleMap.Directions
{
    [System.Security.SecuritySafeCritical]
    internal static class TransitMode
    {
        #region Private
        private static readonly string[] _modeNames = { "BUS", "HEAVY_RAIL", "INTERCITY_BUS", "RAIL", "SUBWAY", "TRAIN", "TRAM" };
        #endregion
        [System.Security.SecuritySafeCritical]
        internal static string Stringify(this ETransitMode mode)
        {
            // An integer value of 4 returns "SUBWAY".
            return _modeNames[(int)mode];
        }

        [System.Security.SecuritySafeCritical]
        internal static ETransitMode Enumify(this string mode)
        {
            // An unmatched or differently cased string gives -1, cast to ETransitMode.
            return (ETransitMode)Array.IndexOf(_modeNames, mode);
        }
    }

}
