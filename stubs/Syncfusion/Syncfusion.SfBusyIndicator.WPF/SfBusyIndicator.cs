// Stand-in for the commercial Syncfusion WPF library (assembly Syncfusion.SfBusyIndicator.WPF): plain WPF code, called members only.
using System.Windows;
using System.Windows.Controls;

namespace Syncfusion.Windows.Controls.Notification
{
    /// <summary>Shows "…" while IsBusy is set (hidden otherwise).</summary>
    public class SfBusyIndicator : ContentControl
    {
        public SfBusyIndicator() { Visibility = Visibility.Collapsed; Content = "…"; }

        public static readonly DependencyProperty IsBusyProperty = DependencyProperty.Register(nameof(IsBusy), typeof(bool), typeof(SfBusyIndicator),
            new PropertyMetadata(false, (d, e) => ((UIElement)d).Visibility = (bool)e.NewValue ? Visibility.Visible : Visibility.Collapsed));
        public bool IsBusy { get => (bool)GetValue(IsBusyProperty); set => SetValue(IsBusyProperty, value); }

        public string Header { get; set; }
    }
}
