/*
 * Lazy, depth-first searches of WPF trees for every descendant of a given type. FindVisualChildren
 * walks the VisualTreeHelper children. FindLogicalChildren walks the LogicalTreeHelper children
 * and skips any that are not DependencyObjects, such as plain strings. Both methods yield a match
 * before its own descendants, recurse into every child whether or not it matched, never yield the
 * parent itself, and yield nothing for a null parent.
 */
using System.Collections.Generic;

using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using System.Collections.Generic;

using System.Windows.Threading;


namespace WinMailPro.Helpers
{
    public class UiTreeHelper
    {
        public static IEnumerable<T> FindVisualChildren<T>(DependencyObject parent) where T : DependencyObject
        {
            if (parent != null)
            {
                // The child count is read again on each pass of the loop, and nothing runs until
                // the caller enumerates the result.
                for (int i = 0; i < VisualTreeHelper.GetChildrenCount(parent); i++)
                {
                    DependencyObject child = VisualTreeHelper.GetChild(parent, i);
                    if (child != null && child is T)
                    {
                        yield return (T)child;
                    }

                    foreach (T childOfChild in FindVisualChildren<T>(child))
                    {
                        yield return childOfChild;
                    }
                }
            }
        }

        public static IEnumerable<T> FindLogicalChildren<T>(DependencyObject parent) where T : DependencyObject
        {
            if (parent != null)
            {
                foreach (object child in LogicalTreeHelper.GetChildren(parent))
                {
                    if (child is DependencyObject depChild)
                    {
                        if (depChild is T)
                        {
                            yield return (T)depChild;
                        }

                        // Recursion follows only DependencyObject children, so content held as
                        // plain objects is not searched further.
                        foreach (var childOfChild in FindLogicalChildren<T>(depChild))
                        {
                            yield return childOfChild;
                        }
                    }
                }
            }
        }
    }
}
