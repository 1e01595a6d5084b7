/*
 * Frame helpers: one returns the data context of the current content, or null when the content is
 * not a FrameworkElement; the other empties the back stack.
 */
namespace System.Windows.Controls {
    
    
    public static class FrameExtensions {
        
        public static object GetDataContext(this System.Windows.Controls.Frame frame) {
            var element = frame.Content as System.Windows.FrameworkElement;
            return element?.DataContext;
        }

        public static void CleanNavigation(this System.Windows.Controls.Frame frame) {
            while (frame.CanGoBack) {
                frame.RemoveBackEntry();
            }
        }
    }
}
