// Stand-in for WPF (not the real product): the brushes, image source and mouse cursor that 090 ProfiBuchen's view
// model sets while it works (field colours, wait cursor; Color/Colors/SolidColorBrush/Cursor in PresentationCore.cs). Nothing is drawn here: they only hold their values.
namespace System.Windows.Media
{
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
