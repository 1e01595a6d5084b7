// Stand-in for WPF (not the real product): the brushes, colours, image source and mouse cursor that 090 ProfiBuchen's view
// model sets while it works (field colours, wait cursor). Nothing is drawn here: they only hold their values.
namespace System.Windows.Media
{
    public struct Color
    {
        public byte A { get; set; }
        public byte R { get; set; }
        public byte G { get; set; }
        public byte B { get; set; }

        public static Color FromArgb(byte a, byte r, byte g, byte b) => new Color { A = a, R = r, G = g, B = b };

        public static Color FromRgb(byte r, byte g, byte b) => FromArgb(255, r, g, b);
    }

    public static class Colors
    {
        public static Color White => Color.FromRgb(0xFF, 0xFF, 0xFF);
        public static Color LightGreen => Color.FromRgb(0x90, 0xEE, 0x90);
        public static Color LightPink => Color.FromRgb(0xFF, 0xB6, 0xC1);
        public static Color LightGoldenrodYellow => Color.FromRgb(0xFA, 0xFA, 0xD2);
    }

    public abstract class Brush { }

    public sealed class SolidColorBrush : Brush
    {
        public SolidColorBrush() { }

        public SolidColorBrush(Color color) { Color = color; }

        public Color Color { get; set; }
    }

    public static class Brushes
    {
        public static SolidColorBrush White => new SolidColorBrush(Colors.White);
    }

    public abstract class ImageSource { }
}

namespace System.Windows.Media.Imaging
{
    public sealed class BitmapImage : ImageSource
    {
        public BitmapImage(Uri uriSource) { UriSource = uriSource; }

        public Uri UriSource { get; set; }
    }
}

namespace System.Windows.Input
{
    public sealed class Cursor { }

    public static class Cursors
    {
        public static Cursor Wait { get; } = new Cursor();
    }

    public static class Mouse
    {
        /// <summary>The cursor over the whole application while it is busy (null: the controls' own).</summary>
        public static Cursor OverrideCursor { get; set; }
    }

    /// <summary>Re-queries commands on input; no input arrives here, so RequerySuggested is never raised.</summary>
    public static class CommandManager
    {
        public static event EventHandler RequerySuggested { add { } remove { } }
    }
}
