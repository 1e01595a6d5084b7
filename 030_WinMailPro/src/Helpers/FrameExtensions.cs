/*
 * Extension helpers for a WPF Frame that read the DataContext of the content currently shown and
 * empty the frame's back stack.
 */
using System.Windows;
using System.Windows.Controls;
using WinMailPro.Contracts.Services;
using WinMailPro.Contracts.ViewModels;
using WinMailPro.Service;

namespace WinMailPro.Helpers;
public static class FrameExtensions
{
    /// <summary>
    /// Returns null when the frame has no content or the content is not a FrameworkElement.
    /// </summary>
    public static object GetDataContext(this Frame frame)
    {
        // Gibt den aktuellen DataContext des Frames zurück
        return (frame.Content as FrameworkElement)?.DataContext;
    }


    /// <summary>
    /// Removes back entries one at a time until CanGoBack is false; the page currently shown stays.
    /// </summary>
    public static void CleanNavigation(this Frame frame)
    {
        while (frame.CanGoBack)
        {
            frame.RemoveBackEntry();
        }
    }
}
