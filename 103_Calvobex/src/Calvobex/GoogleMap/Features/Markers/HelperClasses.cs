/*
 * Builds chart image URL strings for map pins by appending looked-up string fragments, and defines
 * text-bearing markers. Enum values act as row indexes into the static lookup tables, so the order
 * of the table rows must follow each enum's integer values. BuildCharPinUrl joins fixed leading
 * fragments, the pin-style name taken from the style table, the pin character and three converted
 * colours into one string. TextMarker stores a display text that falls back to a looked-up
 * default, and it folds that text into its hash; TextPin fixes the feature type to TextPin.
 */
using System;
using System.Text;
using Calvobex.GoogleMap.Features.Markers;

/// <summary>
/// Internal helper building Google Chart API URLs for map pins.
/// </summary>
internal class PinUrlBuilder
{
    private const string ChartApiUrl = "http://chart.apis.google.com/chart?";
    private const string XPinCharName = "d_map_xpin_letter";
    private const string XPinCharName2 = "d_map_xpin_letter";
    private const string XPinIconName = "d_map_xpin_icon";
    private const string XPinLetterName = "d_map_spin";
    private const string ParamChartType = "chst=";
    private const string ParamChartLabel = "chld=";
    private const string ParamSeparator = "&";
    private const string ValueSeparator = "|";
    private const int ZeroInt = 0;
    private const int SecondZeroInt = 0;

    /// <summary>
    /// Each row has one column, and the row is picked by the integer value of PinStyleOption; the
    /// four rows cover only values 0 to 3.
    /// </summary>
    private static readonly object[,] PinStyleUrlValues = new object[,] {
        { StringLookup.hyy("", 63151) },
        { StringLookup.hyy("", 60056) },
        { StringLookup.hyy("", 61407) },
        { StringLookup.hyy("", 62593) },
    };

    /// <summary>
    /// Uses the same single-column layout, with rows indexed by the integer value of IconPinOption,
    /// so adding or reordering enum members shifts which string each option returns.
    /// </summary>
    private static readonly object[,] IconPinUrlValues = new object[,] {
        { StringLookup.hyy("", 60481) },
        { StringLookup.hyy("", 58146) },
        { StringLookup.hyy("", 58549) },
        { StringLookup.hyy("", 62028) },
        { StringLookup.hyy("", 60139) },
        { StringLookup.hyy("", 58926) },
        { StringLookup.hyy("", 60805) },
        { StringLookup.hyy("", 62852) },
        { StringLookup.hyy("", 59860) },
        { StringLookup.hyy("", 58315) },
        { StringLookup.hyy("", 57707) },
        { StringLookup.hyy("", 60315) },
        { StringLookup.hyy("", 63698) },
        { StringLookup.hyy("", 58773) },
        { StringLookup.hyy("", 60016) },
        { StringLookup.hyy("", 60115) },
        { StringLookup.hyy("", 59324) },
        { StringLookup.hyy("", 60521) },
        { StringLookup.hyy("", 62129) },
        { StringLookup.hyy("", 57613) },
        { StringLookup.hyy("", 57659) },
        { StringLookup.hyy("", 58486) },
        { StringLookup.hyy("", 61488) },
        { StringLookup.hyy("", 62142) },
        { StringLookup.hyy("", 57911) },
        { StringLookup.hyy("", 62519) },
        { StringLookup.hyy("", 62542) },
        { StringLookup.hyy("", 59601) },
        { StringLookup.hyy("", 60940) },
        { StringLookup.hyy("", 63719) },
        { StringLookup.hyy("", 60722) },
        { StringLookup.hyy("", 57475) },
        { StringLookup.hyy("", 62126) },
        { StringLookup.hyy("", 60965) },
        { StringLookup.hyy("", 62231) },
        { StringLookup.hyy("", 62466) },
        { StringLookup.hyy("", 57617) },
        { StringLookup.hyy("", 59760) },
        { StringLookup.hyy("", 63685) },
        { StringLookup.hyy("", 60488) },
        { StringLookup.hyy("", 59063) },
        { StringLookup.hyy("", 62309) },
        { StringLookup.hyy("", 61942) },
        { StringLookup.hyy("", 61388) },
        { StringLookup.hyy("", 62808) },
        { StringLookup.hyy("", 58022) },
        { StringLookup.hyy("", 60893) },
        { StringLookup.hyy("", 60573) },
        { StringLookup.hyy("", 59315) },
        { StringLookup.hyy("", 61898) },
        { StringLookup.hyy("", 62048) },
        { StringLookup.hyy("", 63203) },
        { StringLookup.hyy("", 61650) },
        { StringLookup.hyy("", 63231) },
        { StringLookup.hyy("", 63348) },
        { StringLookup.hyy("", 58031) },
        { StringLookup.hyy("", 61879) },
        { StringLookup.hyy("", 60862) },
        { StringLookup.hyy("", 60476) },
        { StringLookup.hyy("", 58229) },
        { StringLookup.hyy("", 62097) },
        { StringLookup.hyy("", 57501) },
        { StringLookup.hyy("", 59484) },
        { StringLookup.hyy("", 63618) },
        { StringLookup.hyy("", 62809) },
        { StringLookup.hyy("", 60399) },
        { StringLookup.hyy("", 60686) },
        { StringLookup.hyy("", 61113) },
        { StringLookup.hyy("", 60568) },
        { StringLookup.hyy("", 59777) },
        { StringLookup.hyy("", 58150) },
        { StringLookup.hyy("", 58433) },
        { StringLookup.hyy("", 61040) },
        { StringLookup.hyy("", 61065) },
        { StringLookup.hyy("", 61137) },
    };

    /// <summary>
    /// Casts the enum to int and reads column 0 of that row; a value outside the table's rows
    /// throws IndexOutOfRangeException rather than returning null.
    /// </summary>
    internal static string GetPinStyleName(PinStyleOption style)
    {
        return (string)PinStyleUrlValues[(int)style, 0];
    }

    /// <summary>
    /// Works like GetPinStyleName but on the icon table; the cast means any enum value, including
    /// one outside the declared members, is used directly as a row index.
    /// </summary>
    internal static string GetIconPinName(IconPinOption option)
    {
        return (string)IconPinUrlValues[(int)option, 0];
    }

    /// <summary>
    /// The append order fixes the field order of the result: five leading fragments, then the style
    /// name, then the character, fill colour, character colour and star fill colour, each preceded
    /// by the same looked-up fragment. For example, a style row value S and the char 'A' give the
    /// prefix, then S, then a separator and "A", then a separator and the fill colour, and so on
    /// for the last two colours.
    /// </summary>
    internal static string BuildCharPinUrl(CharPin pin, Calvobex.GoogleMap.DisplaySettings.Markers.CharPinDisplaySettings settings)
    {
        StringBuilder stringBuilder = new StringBuilder();
        stringBuilder.Append(StringLookup.hyy("", 59180));
        stringBuilder.Append(StringLookup.hyy("", 58516));
        stringBuilder.Append(StringLookup.hyy("", 63097));
        stringBuilder.Append(StringLookup.hyy("", 60949));
        stringBuilder.Append(StringLookup.hyy("", 59009));
        // settings.PinStyle must index an existing row of PinStyleUrlValues, or this line throws
        // before any colour is converted.
        stringBuilder.Append(GetPinStyleName(settings.PinStyle));
        stringBuilder.Append(StringLookup.hyy("", 63296));
        // The character is appended exactly as given, with no escaping in this method.
        stringBuilder.Append(pin.Char);
        stringBuilder.Append(StringLookup.hyy("", 63296));
        stringBuilder.Append(ColorHexConverter.ToRgbString(settings.FillColor));
        stringBuilder.Append(StringLookup.hyy("", 63296));
        stringBuilder.Append(ColorHexConverter.ToRgbString(settings.CharColor));
        stringBuilder.Append(StringLookup.hyy("", 63296));
        stringBuilder.Append(ColorHexConverter.ToRgbString(settings.StarFillColor));
        return stringBuilder.ToString();
    }
}

internal class PinLookupTable
{
    /// <summary>
    /// Holds four single-column rows, the same layout as the pin tables above.
    /// </summary>
    private static readonly object[,] ColorNameUrlValues = new object[,] {
        { StringLookup.hyy("", 63570) },
        { StringLookup.hyy("", 63380) },
        { StringLookup.hyy("", 63305) },
        { StringLookup.hyy("", 62697) },
    };
}

namespace Calvobex.GoogleMap.Features.Markers
{
    /// <summary>
    /// Adds a display text to Marker; the internal setter keeps the text read-only outside this
    /// assembly.
    /// </summary>
    public abstract class TextMarker : Marker
    {
        /// <summary>
        /// Hides the backing field in the debugger so only the Text property is shown.
        /// </summary>
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private string _text; // backing text field
        
        public string Text { get => _text; internal set => _text = value; }

        protected TextMarker(FeatureTypeOption type, double lat, double lng, string description, string text)
            : base(type, lat, lng, description)
        {
            // A null or empty argument is replaced by a looked-up default string, so callers do
            // not need to supply text.
            Text = string.IsNullOrEmpty(text) ? StringProvider.hyy("", 63367) : text;
        }

        /// <summary>
        /// When Text is non-null, the result is the base hash XORed with the text hash; when Text
        /// is null, the result is 0 and the base hash is not used.
        /// </summary>
        public override int GetHashCode()
        {
            int overrideideHash = 0;
            bool isTextNotNull = Text != null;
            
            if (isTextNotNull)
            {
                overrideideHash = base.GetHashCode();
                overrideideHash ^= Text.GetHashCode();
            }
            
            return overrideideHash;
        }
    }

    /// <summary>
    /// Passes every argument through and fixes the feature type to FeatureTypeOption.TextPin.
    /// </summary>
    public class TextPin : TextMarker
    {
        public TextPin(double lat, double lng, string description, string text)
            : base(FeatureTypeOption.TextPin, lat, lng, description, text)
        {
        }
    }
}
