// Stand-in for the commercial Telerik UI for WPF library (assembly Telerik.Windows.Controls): plain WPF/.NET code, called members only.
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using System.Windows.Media;

namespace Telerik.Windows.Controls
{
    /// <summary>Visual tree walks (parents up, children down).</summary>
    public static class ParentOfTypeExtensions
    {
        public static T ParentOfType<T>(this DependencyObject element) where T : DependencyObject
        {
            for (var p = Parent(element); p != null; p = Parent(p))
                if (p is T t) return t;
            return null;
        }

        public static T GetVisualParent<T>(this DependencyObject element) where T : DependencyObject => element.ParentOfType<T>();

        internal static DependencyObject Parent(DependencyObject d)
            => d is Visual || d is System.Windows.Media.Media3D.Visual3D ? VisualTreeHelper.GetParent(d) ?? LogicalTreeHelper.GetParent(d) : LogicalTreeHelper.GetParent(d);
    }

    public static class ChildrenOfTypeExtensions
    {
        public static IEnumerable<T> ChildrenOfType<T>(this DependencyObject element) where T : DependencyObject
        {
            var count = element is Visual ? VisualTreeHelper.GetChildrenCount(element) : 0;
            for (var i = 0; i < count; i++)
            {
                var child = VisualTreeHelper.GetChild(element, i);
                if (child is T t) yield return t;
                foreach (var grand in child.ChildrenOfType<T>()) yield return grand;
            }
        }

        public static T FindChildByType<T>(this DependencyObject element) where T : DependencyObject => element.ChildrenOfType<T>().FirstOrDefault();
    }
}

namespace Telerik.Windows.Input.Touch
{
    /// <summary>Touch support of the Telerik controls (switched on or off for the whole application).</summary>
    public static class TouchManager
    {
        public static bool IsTouchEnabled { get; set; } = true;
    }
}

namespace Telerik.Windows.Media.Imaging
{
    /// <summary>Writes an element as it is drawn into an image file (format by the encoder).</summary>
    public static class ExportExtensions
    {
        public static void ExportToImage(this FrameworkElement element, string fileName, System.Windows.Media.Imaging.BitmapEncoder encoder)
        {
            var size = new Size(System.Math.Max(element.ActualWidth, 1), System.Math.Max(element.ActualHeight, 1));
            var bitmap = new System.Windows.Media.Imaging.RenderTargetBitmap((int)System.Math.Ceiling(size.Width), (int)System.Math.Ceiling(size.Height), 96, 96, PixelFormats.Pbgra32);
            bitmap.Render(element);
            encoder.Frames.Add(System.Windows.Media.Imaging.BitmapFrame.Create(bitmap));
            using (var stream = System.IO.File.Create(fileName)) encoder.Save(stream);
        }
    }
}
