// Stand-in for WPF (not the real product): PresentationCore for runs where WPF can't run (Mono; .NET 10 on Linux).
// Only what CdMsgBox's constructor names when it hooks its handlers (and the types of settings fields, see below): the base element with its key event, and the
// routed event arguments and handler types. No input reaches a window here, so no event is ever raised.
namespace System.Windows
{
    public class RoutedEventArgs : EventArgs { }

    /// <summary>Shown, hidden or left out of the layout (the planner's data objects carry it for their columns).</summary>
    public enum Visibility : byte { Visible = 0, Hidden = 1, Collapsed = 2 }

    public delegate void RoutedEventHandler(object sender, RoutedEventArgs e);

    public class UIElement
    {
        public event Input.KeyEventHandler PreviewKeyDown;
    }
}

namespace System.Windows.Input
{
    public class KeyEventArgs : RoutedEventArgs { }

    public delegate void KeyEventHandler(object sender, KeyEventArgs e);

    /// <summary>A mouse pointer: the type of WinPlaner's (059) remembered default pointer; never shown here.</summary>
    public sealed class Cursor { }
}

namespace System.Windows.Resources
{
    /// <summary>Names a content file of a WPF assembly (151's WebView2Loader.dll); Mono reads it when a friend assembly loads.</summary>
    [AttributeUsage(AttributeTargets.Assembly, AllowMultiple = true)]
    public sealed class AssemblyAssociatedContentFileAttribute : Attribute
    {
        public AssemblyAssociatedContentFileAttribute(string relativeContentFilePath) { RelativeContentFilePath = relativeContentFilePath; }
        public string RelativeContentFilePath { get; }
    }
}

namespace System.Windows.Media
{
    using System.ComponentModel;
    using System.Globalization;

    /// <summary>An ARGB colour (the planner's colour settings and highlight brushes); written as "#AARRGGBB".</summary>
    public struct Color
    {
        public byte A, R, G, B;
        public static Color FromArgb(byte a, byte r, byte g, byte b) => new Color { A = a, R = r, G = g, B = b };
        public static Color FromRgb(byte r, byte g, byte b) => FromArgb(255, r, g, b);
        public override string ToString() => $"#{A:X2}{R:X2}{G:X2}{B:X2}";
    }

    /// <summary>The named colours that the planner's data objects and 090's view model use.</summary>
    public static class Colors
    {
        public static Color Transparent => Color.FromArgb(0, 255, 255, 255);
        public static Color White => Color.FromRgb(255, 255, 255);
        public static Color Red => Color.FromRgb(255, 0, 0);
        public static Color Green => Color.FromRgb(0, 128, 0);
        public static Color LightYellow => Color.FromRgb(255, 255, 224);
        public static Color Black => Color.FromRgb(0, 0, 0);
        public static Color Blue => Color.FromRgb(0, 0, 255);
        public static Color DarkRed => Color.FromRgb(139, 0, 0);
        public static Color LightCoral => Color.FromRgb(240, 128, 128);
        public static Color LightGreen => Color.FromRgb(144, 238, 144);
        public static Color LightPink => Color.FromRgb(255, 182, 193);
        public static Color LightGoldenrodYellow => Color.FromRgb(250, 250, 210);
    }

    public abstract class Brush { }

    /// <summary>A brush of one colour; user settings store it as "#AARRGGBB" or "#RRGGBB".</summary>
    [TypeConverter(typeof(SolidColorBrushConverter))]
    public sealed class SolidColorBrush : Brush
    {
        public SolidColorBrush() { }
        public SolidColorBrush(Color color) { Color = color; }
        public Color Color { get; set; }
        public override string ToString() => Color.ToString();
    }

    public sealed class SolidColorBrushConverter : TypeConverter
    {
        public override bool CanConvertFrom(ITypeDescriptorContext context, Type sourceType) => sourceType == typeof(string);
        public override bool CanConvertTo(ITypeDescriptorContext context, Type destinationType) => destinationType == typeof(string);

        public override object ConvertFrom(ITypeDescriptorContext context, CultureInfo culture, object value)
        {
            var hex = ((string)value).Trim().TrimStart('#');
            if (hex.Length == 6) hex = "FF" + hex;
            var argb = uint.Parse(hex, NumberStyles.HexNumber, CultureInfo.InvariantCulture);
            return new SolidColorBrush(Color.FromArgb((byte)(argb >> 24), (byte)(argb >> 16), (byte)(argb >> 8), (byte)argb));
        }

        public override object ConvertTo(ITypeDescriptorContext context, CultureInfo culture, object value, Type destinationType) => value?.ToString();
    }
}
