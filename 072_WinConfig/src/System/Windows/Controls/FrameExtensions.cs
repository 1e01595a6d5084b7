/*
 * Adds two Frame helpers: one reads the data context of the frame's current content, and the other
 * empties its back-navigation history.
 */
using System.Windows.Controls;

namespace System.Windows.Controls;

public static class FrameExtensions
{
    public static object? GetDataContext(this Frame frame)
    {
        // Content that is null or not a FrameworkElement has no DataContext to read, so the method
        // returns null.
        if (frame.Content is FrameworkElement element)
            return element.DataContext;

        return null;
    }

    public static void CleanNavigation(this Frame frame)
    {
        // Each pass removes one back entry until CanGoBack reports that none remain.
        while (frame.CanGoBack)
            frame.RemoveBackEntry();
    }
}
