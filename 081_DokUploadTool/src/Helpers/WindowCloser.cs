/*
 * Lets a view model close its window, or block closing, without holding the window. Setting the
 * attached EnableWindowClosing property on an element waits for that element to load. Then, if its
 * DataContext implements ICloseWindow, it binds the view model's CloseWindow action to the
 * window's Close and cancels Closing while CanCloseWindow is false.
 */
using System.Windows;

namespace DokUploadTool.Helpers
{
    public interface ICloseWindow
    {
        Action? CloseWindow { get; set; }
        bool CanCloseWindow { get; set; }
    }

    public class WindowCloser
    {

        #region Attached Properties

        /// <summary>
        /// Defaults to false; every change runs OnEnableWindowClosingChanged.
        /// </summary>
        public static readonly DependencyProperty EnableWindowClosingProperty =
            DependencyProperty.RegisterAttached("EnableWindowClosing",
                                                typeof(bool),
                                                typeof(WindowCloser),
                                                new PropertyMetadata(false, OnEnableWindowClosingChanged));

        [AttachedPropertyBrowsableForType(typeof(FrameworkElement))]
        public static bool GetEnableWindowClosing(DependencyObject obj)
        {
            return (bool)obj.GetValue(EnableWindowClosingProperty);
        }

        public static void SetEnableWindowClosing(DependencyObject obj, bool value)
        {
            obj.SetValue(EnableWindowClosingProperty, value);
        }
        private static void OnEnableWindowClosingChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            if (d is not FrameworkElement elem) return;
            // DataContext is read when the element loads, so it must be set by then; a DataContext
            // set later is not wired up.
            elem.Loaded += (s, t) =>
            {
                dynamic? vm = elem.DataContext;
                if (vm is ICloseWindow cwInterface)
                {
                    var wnd = GetWindow(elem);
                    if (wnd != null)
                    {
                        // The action is combined with any delegate already assigned to
                        // CloseWindow, not replacing it.
                        cwInterface.CloseWindow += () => wnd?.Close();

                        wnd.Closing += (c, q) =>
                        {
                            // Checked on every close attempt, including ones started through
                            // CloseWindow, so the view model must set CanCloseWindow to true
                            // before invoking it.
                            q.Cancel = !cwInterface.CanCloseWindow;
                        };
                    }
                }
            };
        }

        /// <summary>
        /// Returns the element itself when it is a Window; otherwise returns the window that hosts
        /// it, which WPF gives as null for an element not in a window.
        /// </summary>
        private static Window GetWindow(DependencyObject d)
        {
            if (d is Window)
            {
                return (Window)d;
            }
            else
            {
                return Window.GetWindow(d);
            }
        }

        #endregion
    }
}
