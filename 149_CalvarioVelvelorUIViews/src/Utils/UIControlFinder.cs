/*
 * Searches WPF visual and logical trees for elements of a given type, either all matching
 * descendants or the nearest matching ancestor. The descendant searches are lazy and depth-first:
 * each child is tested and yielded before its own subtree is walked. The ancestor searches recurse
 * upward one parent at a time and stop at the first match.
 */
using System.Collections.Generic;
using System.Windows;
using System.Windows.Media;

namespace Calvario.Velvelor.UI.Views.Utils
{
    internal class UIControlFinder
    {
        public static IEnumerable<T> FindVisualChildren<T>(DependencyObject parent)
            where T : DependencyObject
        {
            // A null parent yields an empty sequence instead of failing.
            if (parent != null)
            {
                int childCount = VisualTreeHelper.GetChildrenCount(parent);
                for (int i = 0; i < childCount; i++)
                {
                    DependencyObject child = VisualTreeHelper.GetChild(parent, i);
                    // A matching child is still descended into, so nested matches also appear; a
                    // Grid inside a Grid yields the outer one, then the inner one.
                    if (child != null && child is T)
                    {
                        yield return (T)child;
                    }

                    foreach (T childOfChild in UIControlFinder.FindVisualChildren<T>(child))
                    {
                        yield return childOfChild;
                    }
                }
            }
        }

        public static IEnumerable<T> FindLogicalChildren<T>(DependencyObject parent)
            where T : DependencyObject
        {
            if (parent != null)
            {
                foreach (object child in LogicalTreeHelper.GetChildren(parent))
                {
                    // Logical children can be plain objects such as text content; those are
                    // neither yielded nor searched.
                    if (child is DependencyObject)
                    {
                        DependencyObject depChild = (DependencyObject)child;
                        if (depChild is T)
                        {
                            yield return (T)depChild;
                        }

                        foreach (T childOfChild in UIControlFinder.FindLogicalChildren<T>(depChild))
                        {
                            yield return childOfChild;
                        }
                    }
                }
            }
        }

        public static T FindVisualParent<T>(DependencyObject child)
            where T : DependencyObject
        {
            // The starting element itself is never tested; the search begins at its parent.
            DependencyObject parent = VisualTreeHelper.GetParent(child);
            // Reaching the root without a match ends the recursion with null.
            if(parent == null)
                return null;

            T tParent = parent as T;
            if (tParent != null)
                return tParent;

            return UIControlFinder.FindVisualParent<T>(parent);
        }

        public static T FindLogicalParent<T>(DependencyObject child)
            where T : DependencyObject
        {
            DependencyObject parent = LogicalTreeHelper.GetParent(child);
            if (parent == null)
                return null;

            T tParent = parent as T;
            if (tParent != null)
                return tParent;

            return UIControlFinder.FindLogicalParent<T>(parent);
        }
    }
}
