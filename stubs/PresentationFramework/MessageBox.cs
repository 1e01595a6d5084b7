// Stand-in for WPF (not the real product): PresentationFramework for runs where WPF can't run (Mono; .NET 10 on Linux).
// Only what the program code running there touches: the message box (no window: the text goes to standard error and the
// box answers with its default, else with the answer named in the environment variable MESSAGEBOX_ANSWER (Yes, No,
// OK, Cancel), else as a user who clicks OK/Yes), and the window types a dialog class is declared with
// (Common.VB.Dialogs.CdMsgBox), whose ShowDialog writes the dialog's text to standard error the same way. No window is
// ever shown.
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
            if (Enum.TryParse(Environment.GetEnvironmentVariable("MESSAGEBOX_ANSWER"), out MessageBoxResult answer)) return answer;
            return button == MessageBoxButton.YesNo || button == MessageBoxButton.YesNoCancel ? MessageBoxResult.Yes : MessageBoxResult.OK;
        }
    }

    /// <summary>Base of the windows; the members that CdMsgBox sets and hooks.</summary>
    public class FrameworkElement : UIElement
    {
        public object DataContext { get; set; }
        public event RoutedEventHandler Loaded;
    }

    /// <summary>
    /// A window cannot be shown here. ShowDialog writes what a message dialog shows, its view model's (DataContext)
    /// Caption, Text and Details, to standard error as MessageBox.Show does, and leaves the view model's result (its
    /// default) as it is; a window with no text to show fails.
    /// </summary>
    public class Window : FrameworkElement
    {
        public Window Owner { get; set; }
        public bool ShowInTaskbar { get; set; }
        public WindowStartupLocation WindowStartupLocation { get; set; }
        public bool IsActive => false;
        public event System.ComponentModel.CancelEventHandler Closing;

        public bool? ShowDialog()
        {
            string Shown(string name) => DataContext?.GetType().GetProperty(name)?.GetValue(DataContext, null)?.ToString();
            if (Shown("Text") == null) throw new PlatformNotSupportedException("WPF windows cannot be shown here.");
            var details = string.IsNullOrEmpty(Shown("Details")) ? "" : Environment.NewLine + Shown("Details");
            Console.Error.WriteLine($"[{Shown("MsgBoxImage")}] {Shown("Caption")}: {Shown("Text")}{details}");
            return false;
        }
    }

    public enum WindowStartupLocation { Manual = 0, CenterScreen = 1, CenterOwner = 2 }

    /// <summary>No WPF application runs here: Current is null, as in a WinForms program.</summary>
    public class Application
    {
        public static Application Current => null;
        public Window MainWindow { get; set; }
        /// <summary>No XAML is loaded here: the window is never shown.</summary>
        public static void LoadComponent(object component, Uri resourceLocator) { }
        public WindowCollection Windows { get; } = new WindowCollection();
    }

    public sealed class WindowCollection : System.Collections.Generic.List<Window> { }
}

namespace System.Windows.Controls
{
    // the named elements of CdMsgBox (cmdOK, cmdYes, cmdNo, cmdCancel, lstOptions)
    public class Button { }
    public class ListBox { }
    // types of fields of PhotoAppSynchro's ControlFunctions, of its tray window (whose info text the actions set) and of
    // the window its actions open (the status bar, a Telerik RadProgressBar; menus, buttons, key fields; the wage-type
    // combo boxes of LohnartenStandard)
    public class ProgressBar { }
    public class ComboBox { }
    public class Menu { }
    public class MenuItem { }
    public class TextBox { }
    public class Border { }
    public class Image { }
    public class StackPanel { }
    public class TextBlock : FrameworkElement { public string Text { get; set; } }
    // types of fields of WinReport's PDF form window (its PDF view, zoom slider, export check box, bottom grid)
    public class Control : FrameworkElement { }
    public class ContentControl : Control { }
    public class CheckBox : ContentControl { }
    public class Slider : Control { }
    public class Grid : FrameworkElement { }
    // the named elements of 117's Outlook folder dialog (CommonWinArchiv.Views.OutlookPostfächer)
    public class DataGrid { }
    public class DataGridCheckBoxColumn { }
}
