/*
 * Generic helpers that search WPF visual and logical trees for elements of a given type, either
 * downward through all descendants or upward to the nearest ancestor. The downward searches are
 * lazy recursive iterators, so nothing is walked until the result is enumerated. The upward
 * searches recurse one parent at a time and return null at the root.
 */
using System.Collections.Generic;
using System.Windows;
using System.Windows.Media;

namespace Dokumentenmanagement.Utils
{
    static class UIHelper
    {
        /// <summary>
        /// Search is depth-first pre-order: a match is yielded before its own descendants, and the
        /// search continues below matches, so nested matches are all returned. A null parent gives
        /// an empty sequence.
        /// </summary>
        public static IEnumerable<T> FindVisualChildren<T>(DependencyObject parent) where T : DependencyObject
        {
            if (parent != null)
            {
                for (int i = 0; i < System.Windows.Media.VisualTreeHelper.GetChildrenCount(parent); i++)
                {
                    DependencyObject child = System.Windows.Media.VisualTreeHelper.GetChild(parent, i);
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

        /// <summary>
        /// Children returned by LogicalTreeHelper that are not DependencyObjects, such as plain
        /// string content, are neither yielded nor searched below.
        /// </summary>
        public static IEnumerable<T> FindLogicalChildren<T>(this DependencyObject parent) where T : DependencyObject
        {
            if (parent != null)
            {
                foreach (var c in LogicalTreeHelper.GetChildren(parent))
                {
                    if (c is DependencyObject)
                    {
                        DependencyObject depChild = (DependencyObject)c;
                        if (depChild is T)
                        {
                            yield return (T)depChild;
                        }

                        foreach (T childOfChild in FindLogicalChildren<T>(depChild))
                        {
                            yield return childOfChild;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// The child itself is never returned even if it is a T. The result is the nearest visual
        /// ancestor of type T, or null when the root is reached first.
        /// </summary>
        public static T FindVisualParent<T>(DependencyObject child)
           where T : DependencyObject
        {
            DependencyObject parent = VisualTreeHelper.GetParent(child);

            if (parent == null)
            {
                return null;
            }

            T parentT = parent as T;
            if (parentT != null)
            {
                return parentT;
            }
            else
            {
                return FindVisualParent<T>(parent);
            }
        }

        /// <summary>
        /// Same upward walk as FindVisualParent, but following logical parents instead of visual
        /// ones.
        /// </summary>
        public static T FindLogicalParent<T>(this DependencyObject child)
          where T : DependencyObject
        {
            DependencyObject parent = LogicalTreeHelper.GetParent(child);

            if (parent == null)
            {
                return null;
            }

            T parentT = parent as T;
            if (parentT != null)
            {
                return parentT;
            }
            else
            {
                return FindLogicalParent<T>(parent);
            }
        }
    }
}
