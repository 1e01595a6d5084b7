/*
 * Attached property that links a view's ICloseWindow view model to the Window hosting the view.
 * When the property changes on a FrameworkElement, a Loaded handler is added. On load, if the
 * DataContext implements ICloseWindow, the view model's CloseWindow action is extended with a call
 * to Window.Close, and the window's Closing event is cancelled whenever CanCloseWindow is false.
 */
using System.Windows;
using WinMailPro.Contracts.ViewModels;

namespace WinMailPro.Helpers;

public class ShellWindowCloser
{
    public static readonly DependencyProperty EnableWindowClosingProperty =
        DependencyProperty.RegisterAttached("EnableWindowClosing", typeof(bool), typeof(ShellWindowCloser), new PropertyMetadata(false, OnEnableWindowClosingChanged));

    public static bool GetEnableWindowClosing(DependencyObject obj)
    {
        return (bool)obj.GetValue(EnableWindowClosingProperty);
    }

    public static void SetEnableWindowClosing(DependencyObject obj, bool value)
    {
        obj.SetValue(EnableWindowClosingProperty, value);
    }

    /// <summary>
    /// Runs on every change of the value, including a change to false, and reads the DataContext
    /// only when Loaded fires, not at the moment the property is set.
    /// </summary>
    private static void OnEnableWindowClosingChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
    {
        if (d is FrameworkElement elem)
        {

            elem.Loaded += (s, p) =>
            { 

                if (elem.DataContext is ICloseWindow vm)
                { 
                    Window window = GetWindow(elem);
                    if (window != null)
                    {
                        vm.CloseWindow += () => window?.Close();

                        window.Closing += (c, h) =>
                        {
                            h.Cancel = !vm.CanCloseWindow;
                        };
                    }
                }
            };
        }
    }

    /// <summary>
    /// Returns the object itself when it is a Window; otherwise it returns the window hosting it,
    /// which can be null.
    /// </summary>
    private static Window GetWindow(DependencyObject d)
    {
        if (d is Window)
        {
            return (Window)d;
        }
        return Window.GetWindow(d);
    }
    
}
