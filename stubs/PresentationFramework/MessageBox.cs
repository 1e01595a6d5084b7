// Stand-in for WPF (not the real product): PresentationFramework for runs where WPF can't run (Mono; .NET 10 on Linux).
// Only what the program code running there touches: the message box (no window: the text goes to standard error and the
// box answers with its default, else as a user who clicks OK/Yes), and the window types a dialog class is declared with,
// so that Mono can compile the methods that name such a dialog (Common.VB.Dialogs.CdMsgBox). No window is ever shown.
using System;

namespace System.Windows
{
    public enum MessageBoxButton { OK = 0, OKCancel = 1, YesNoCancel = 3, YesNo = 4 }

    public enum MessageBoxImage { None = 0, Hand = 16, Stop = 16, Error = 16, Question = 32, Exclamation = 48, Warning = 48, Asterisk = 64, Information = 64 }

    public enum MessageBoxResult { None = 0, OK = 1, Cancel = 2, Yes = 6, No = 7 }

    public static class MessageBox
    {
        public static MessageBoxResult Show(string messageBoxText) => Show(messageBoxText, "", MessageBoxButton.OK, MessageBoxImage.None, MessageBoxResult.None);
        public static MessageBoxResult Show(string messageBoxText, string caption) => Show(messageBoxText, caption, MessageBoxButton.OK, MessageBoxImage.None, MessageBoxResult.None);
        public static MessageBoxResult Show(string messageBoxText, string caption, MessageBoxButton button) => Show(messageBoxText, caption, button, MessageBoxImage.None, MessageBoxResult.None);
        public static MessageBoxResult Show(string messageBoxText, string caption, MessageBoxButton button, MessageBoxImage icon) => Show(messageBoxText, caption, button, icon, MessageBoxResult.None);

        public static MessageBoxResult Show(string messageBoxText, string caption, MessageBoxButton button, MessageBoxImage icon, MessageBoxResult defaultResult)
        {
            Console.Error.WriteLine($"[{icon}] {caption}: {messageBoxText}");
            if (defaultResult != MessageBoxResult.None) return defaultResult;
            return button == MessageBoxButton.YesNo || button == MessageBoxButton.YesNoCancel ? MessageBoxResult.Yes : MessageBoxResult.OK;
        }
    }

    /// <summary>Base of the windows; the members that CdMsgBox.ShowDlg sets, so that its code compiles under Mono.</summary>
    public class FrameworkElement
    {
        public object DataContext { get; set; }
    }

    /// <summary>A window cannot be shown here; the type exists so that dialog classes load.</summary>
    public class Window : FrameworkElement
    {
        public Window() => throw new PlatformNotSupportedException("WPF windows cannot be shown here.");
        public Window Owner { get; set; }
        public bool ShowInTaskbar { get; set; }
        public WindowStartupLocation WindowStartupLocation { get; set; }
        public bool IsActive => false;
        public bool? ShowDialog() => throw new PlatformNotSupportedException("WPF windows cannot be shown here.");
        public event System.ComponentModel.CancelEventHandler Closing;
    }

    public enum WindowStartupLocation { Manual = 0, CenterScreen = 1, CenterOwner = 2 }

    /// <summary>No WPF application runs here: Current is null, as in a WinForms program.</summary>
    public class Application
    {
        public static Application Current => null;
        public WindowCollection Windows { get; } = new WindowCollection();
    }

    public sealed class WindowCollection : System.Collections.Generic.List<Window> { }
}

namespace System.Windows.Controls
{
    // the named elements of CdMsgBox (cmdOK, cmdYes, cmdNo, cmdCancel, lstOptions)
    public class Button { }
    public class ListBox { }
}
