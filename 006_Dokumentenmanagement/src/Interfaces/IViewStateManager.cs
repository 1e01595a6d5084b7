using System.Windows;
using System.Windows.Controls;

namespace Dokumentenmanagement.Interfaces
{
    /// <summary>
    /// Keeps the UI state of each registered view, such as layout, so that it can be stored and
    /// restored.
    /// </summary>
    public interface IViewStateManager
    {
        void RegisterControl(string viewName, FrameworkElement control);
        void StoreViewState(FrameworkElement view); // Use FrameworkElement as a base
        void RestoreViewState(FrameworkElement view); // Use FrameworkElement as a base
    }

}
