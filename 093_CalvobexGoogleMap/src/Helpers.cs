// Literal notations of the map's values for the page script (the component's helpers, not in the repository;
// written from their callers).
using System.Globalization;
using Calvobex.GoogleMap.Cultures;
using Calvobex.GoogleMap.GeoData;
using Calvobex.GoogleMap.Geocodings;
using Calvobex.GoogleMap.Helpers;

namespace Calvobex.GoogleMap.Helpers
{
    internal static class LiteralNotations
    {
        /// <summary>GERMAN_GERMANY → "de-DE".</summary>
        internal static string ToLiteralNotation(this ECultureType culture)
        {
            // Maps each listed culture to its language-region code.
            switch (culture)
            {
                case ECultureType.GERMAN_GERMANY: return "de-DE";
                case ECultureType.ENGLISH_UNITED_STATES: return "en-US";
                case ECultureType.ENGLISH_UNITED_KINGDOM: return "en-GB";
                case ECultureType.FRENCH_FRANCE: return "fr-FR";
                case ECultureType.ITALIAN_ITALY: return "it-IT";
                case ECultureType.SPANISH_SPAIN: return "es-ES";
                case ECultureType.DUTCH_NETHERLANDS: return "nl-NL";
                case ECultureType.POLISH_POLAND: return "pl-PL";
                case ECultureType.TURKISH_TURKEY: return "tr-TR";
                case ECultureType.CZECH_CZECH_REPUBLIC: return "cs-CZ";
                case ECultureType.KOREAN_KOREA: return "ko-KR";
                // Every value not listed above, including any integer cast to the enum, comes out
                // as "ja-JP".
                default: return "ja-JP";
            }
        }

    }
}

namespace Calvobex.GoogleMap
{
    /// <summary>
    /// Both methods only forward to ToLiteralNotation, so GERMAN_GERMANY gives "de-DE" from either
    /// one.
    /// </summary>
    internal static class CultureTexts
    {
        /// <summary>The culture's language code ("de-DE") under the names the requests use.</summary>
        internal static string ToLanguageCode(this ECultureType culture) => culture.ToLiteralNotation();
        internal static string AsString(this ECultureType culture) => culture.ToLiteralNotation();
    }
}

namespace Calvobex.GoogleMap.Geocodings.Requests
{
    /// <summary>
    /// A second LiteralNotations class in another namespace, building the values used by geocoding
    /// requests.
    /// </summary>
    internal static class LiteralNotations
    {
        /// <summary>
        /// A null culture gives null here rather than the "ja-JP" default, because ?. skips
        /// ToLiteralNotation.
        /// </summary>
        internal static string GetStringRepesentation(this ECultureType? culture) => culture?.ToLiteralNotation();

        /// <summary>
        /// An anonymous object with the properties south, west, north and east; a null bounds
        /// throws NullReferenceException when its members are read.
        /// </summary>
        internal static object ToBoundsLiteralNotation(this LatLngBounds bounds) =>
            new { south = bounds.South, west = bounds.West, north = bounds.North, east = bounds.East };

        /// <summary>
        /// Restriction fields that are null stay as null properties rather than being left out.
        /// </summary>
        internal static object ToComponentRestrictionsLiteralNotation(this GeocoderComponentRestrictions restrictions) =>
            new { administrativeArea = restrictions.AdministrativeArea, country = restrictions.Country, locality = restrictions.Locality, postalCode = restrictions.PostalCode, route = restrictions.Route };
    }
}
