using System.Windows;
using System.Windows.Media;
using System.Collections.Generic;

namespace Calvario.DmsDoksViewer.Helpers
{
	/// <summary>
	/// Provides a set of static methods for finding WPF controls in the visual tree.
	/// </summary>
	internal class UIHelper
	{
		#region methods
		/// <summary>
		/// Gets all the visual children of type T recursively.
		/// </summary>
		/// <typeparam name="T">Type of child objects expected.</typeparam>
		/// <param name="parent">The parent of the child visual object.</param>
		/// <returns>List of all visual children of type T.</returns>
		public static IEnumerable<T> FindVisualChildren<T>(DependencyObject parent) where T : DependencyObject
		{
			if (parent != null)
			{
				// Walks depth-first: each child is yielded before its own descendants. Because of
				// yield return, the search only runs when the result is enumerated.
				for (int i = 0; i < VisualTreeHelper.GetChildrenCount(parent); i++)
				{
					DependencyObject child = VisualTreeHelper.GetChild(parent, i);
					// A match is still searched further, so nested T inside a T is returned too.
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
		#endregion

		#region FindLogicalChildren
		/// <summary>
		/// Gets all the logical children of type T recursively.
		/// </summary>
		/// <typeparam name="T">Type of child objects expected.</typeparam>
		/// <param name="parent">The parent of the child logical object.</param>
		/// <returns>List of all logical children of type T.</returns>
		public static IEnumerable<T> FindLogicalChildren<T>(DependencyObject parent) where T : DependencyObject
		{
			if (parent != null)
			{
				foreach (object rawChild in LogicalTreeHelper.GetChildren(parent))
				{
					// Logical children can be plain objects such as strings; only
					// DependencyObjects are yielded or descended into.
					if (rawChild is DependencyObject)
					{
						DependencyObject depChild = (DependencyObject)rawChild;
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
		#endregion

		#region FindVisualParent
		/// <summary>
		/// Gets the visual parent of the specified type.
		/// </summary>
		/// <typeparam name="T">Type of object that is the parent.</typeparam>
		/// <param name="child">The child of the T parent.</param>
		/// <returns>The parent object or null.</returns>
		public static T FindVisualParent<T>(DependencyObject child) where T : DependencyObject
		{
			//get parent item
			DependencyObject parentObject = VisualTreeHelper.GetParent(child);

			//we've reached the end of the tree
			if (parentObject == null) return null;

			//check if the parent matches the type we're looking for
			T parent = parentObject as T;
			// Returns the nearest ancestor of type T, starting from the direct parent, so the
			// child itself never counts.
			if (parent != null)
			{
				return parent;
			}
			else
			{
				// Recurses upward until a match is found or the root is reached, where null is
				// returned.
				return FindVisualParent<T>(parentObject);
			}
		}
		#endregion

		#region FindLogicalParent
		/// <summary>
		/// Gets the logical parent of the specified type.
		/// </summary>
		/// <typeparam name="T">Type of object that is the parent.</typeparam>
		/// <param name="child">The child of the T parent.</param>
		/// <returns>The parent object or null.</returns>
		public static T FindLogicalParent<T>(DependencyObject child) where T : DependencyObject
		{
			//get parent item
			DependencyObject parentObject = LogicalTreeHelper.GetParent(child);

			//we've reached the end of the tree
			if (parentObject == null) return null;

			//check if the parent matches the type we're looking for
			T parent = parentObject as T;
			// Same as FindVisualParent but walks the logical tree, which can differ from the
			// visual one inside templates.
			if (parent != null)
			{
				return parent;
			}
			else
			{
				return FindLogicalParent<T>(parentObject);
			}
		}
		#endregion
	}
}
