// Stand-in for WPF (not the real product): PresentationCore for runs where WPF can't run (Mono; .NET 10 on Linux).
// Only what CdMsgBox's constructor names when it hooks its handlers: the base element with its key event, and the
// routed event arguments and handler types. No input reaches a window here, so no event is ever raised.
namespace System.Windows
{
    public class RoutedEventArgs : EventArgs { }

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
