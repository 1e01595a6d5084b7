// Stand-in for the commercial Telerik UI for WPF library (assembly Telerik.Windows.Controls.Input): plain WPF/.NET code, called members only.
using System.Windows;

namespace Telerik.Windows.Controls
{
    /// <summary>Hint text shown behind an empty text box (kept as settings; the stand-in shows it as the box's tool tip).</summary>
    public static class BackgroundLabelBehavior
    {
        public static readonly DependencyProperty IsEnabledProperty = DependencyProperty.RegisterAttached("IsEnabled", typeof(bool), typeof(BackgroundLabelBehavior),
            new PropertyMetadata(false, Update));
        public static bool GetIsEnabled(DependencyObject d) => (bool)d.GetValue(IsEnabledProperty);
        public static void SetIsEnabled(DependencyObject d, bool value) => d.SetValue(IsEnabledProperty, value);

        public static readonly DependencyProperty BackgroundLabelContentProperty = DependencyProperty.RegisterAttached("BackgroundLabelContent", typeof(object), typeof(BackgroundLabelBehavior),
            new PropertyMetadata(null, Update));
        public static object GetBackgroundLabelContent(DependencyObject d) => d.GetValue(BackgroundLabelContentProperty);
        public static void SetBackgroundLabelContent(DependencyObject d, object value) => d.SetValue(BackgroundLabelContentProperty, value);

        public static readonly DependencyProperty BackgroundTextHorizontalAlignmentProperty = DependencyProperty.RegisterAttached("BackgroundTextHorizontalAlignment", typeof(HorizontalAlignment), typeof(BackgroundLabelBehavior));
        public static HorizontalAlignment GetBackgroundTextHorizontalAlignment(DependencyObject d) => (HorizontalAlignment)d.GetValue(BackgroundTextHorizontalAlignmentProperty);
        public static void SetBackgroundTextHorizontalAlignment(DependencyObject d, HorizontalAlignment value) => d.SetValue(BackgroundTextHorizontalAlignmentProperty, value);

        public static readonly DependencyProperty BackgroundTextVerticalAlignmentProperty = DependencyProperty.RegisterAttached("BackgroundTextVerticalAlignment", typeof(VerticalAlignment), typeof(BackgroundLabelBehavior));
        public static VerticalAlignment GetBackgroundTextVerticalAlignment(DependencyObject d) => (VerticalAlignment)d.GetValue(BackgroundTextVerticalAlignmentProperty);
        public static void SetBackgroundTextVerticalAlignment(DependencyObject d, VerticalAlignment value) => d.SetValue(BackgroundTextVerticalAlignmentProperty, value);

        private static void Update(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            // The label is copied in only when the element has no tool tip, it is never removed,
            // and the alignment settings are unused. Telerik draws the content as hint text inside
            // the empty box and hides it once text is typed.
            if (GetIsEnabled(d) && d is FrameworkElement fe && fe.ToolTip == null) fe.ToolTip = GetBackgroundLabelContent(d);
        }
    }
}
