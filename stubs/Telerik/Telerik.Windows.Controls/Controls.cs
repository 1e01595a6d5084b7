// Stand-in for the commercial Telerik UI for WPF library (assembly Telerik.Windows.Controls): plain WPF/.NET code, called members only.
using System;
using System.Collections.ObjectModel;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using Telerik.Windows;

namespace Telerik.Windows.Controls
{
    /// <summary>Telerik label: a plain WPF label.</summary>
    public class Label : System.Windows.Controls.Label { }

    /// <summary>Telerik expander: a WPF expander whose Expanded/Collapsed events carry RadRoutedEventArgs.</summary>
    public class RadExpander : Expander
    {
        public static readonly new RoutedEvent ExpandedEvent = Routed.Register<RadExpander, RadRoutedEventHandler>("Expanded");
        public static readonly new RoutedEvent CollapsedEvent = Routed.Register<RadExpander, RadRoutedEventHandler>("Collapsed");
        public static readonly RoutedEvent PreviewCollapsedEvent = Routed.Register<RadExpander, RadRoutedEventHandler>("PreviewCollapsed", RoutingStrategy.Tunnel);
        public static readonly RoutedEvent PreviewExpandedEvent = Routed.Register<RadExpander, RadRoutedEventHandler>("PreviewExpanded", RoutingStrategy.Tunnel);

        public new event RadRoutedEventHandler Expanded { add => AddHandler(ExpandedEvent, value); remove => RemoveHandler(ExpandedEvent, value); }
        public new event RadRoutedEventHandler Collapsed { add => AddHandler(CollapsedEvent, value); remove => RemoveHandler(CollapsedEvent, value); }
        public event RadRoutedEventHandler PreviewCollapsed { add => AddHandler(PreviewCollapsedEvent, value); remove => RemoveHandler(PreviewCollapsedEvent, value); }
        public event RadRoutedEventHandler PreviewExpanded { add => AddHandler(PreviewExpandedEvent, value); remove => RemoveHandler(PreviewExpandedEvent, value); }

        /// <summary>
        /// CornerRadius, ExpandButtonPosition and ExpandToParentBounds are only stored in this stub
        /// and change nothing on screen, unlike Telerik, where they affect the expander's look and
        /// layout.
        /// </summary>
        public CornerRadius CornerRadius { get; set; }
        public ExpandButtonPosition ExpandButtonPosition { get; set; }
        public bool ExpandToParentBounds { get; set; }

        /// <summary>
        /// The preview event is raised only after IsExpanded has already changed, and its Handled
        /// flag is never read. So in this stub, handling PreviewExpanded or PreviewCollapsed cannot
        /// cancel the change, unlike Telerik, where handling the preview event stops it.
        /// </summary>
        protected override void OnExpanded()
        {
            var preview = new RadRoutedEventArgs(PreviewExpandedEvent, this);
            RaiseEvent(preview);
            base.OnExpanded();
            RaiseEvent(new RadRoutedEventArgs(ExpandedEvent, this));
        }

        protected override void OnCollapsed()
        {
            var preview = new RadRoutedEventArgs(PreviewCollapsedEvent, this);
            RaiseEvent(preview);
            base.OnCollapsed();
            RaiseEvent(new RadRoutedEventArgs(CollapsedEvent, this));
        }
    }

    public enum ExpandButtonPosition { Left, Right }

    /// <summary>Shows <see cref="BusyContent"/> over its content while <see cref="IsBusy"/> is set.</summary>
    public class RadBusyIndicator : ContentControl
    {
        /// <summary>
        /// In this stub IsBusy only disables the control. BusyContent is stored but never drawn,
        /// and DisplayAfter, IsIndeterminate and ProgressValue are ignored. Telerik instead shows
        /// the busy content over the content once the DisplayAfter delay has passed.
        /// </summary>
        public static readonly DependencyProperty IsBusyProperty = DependencyProperty.Register(nameof(IsBusy), typeof(bool), typeof(RadBusyIndicator),
            new PropertyMetadata(false, (d, e) => ((RadBusyIndicator)d).IsEnabled = !(bool)e.NewValue));
        public bool IsBusy { get => (bool)GetValue(IsBusyProperty); set => SetValue(IsBusyProperty, value); }

        public static readonly DependencyProperty BusyContentProperty = DependencyProperty.Register(nameof(BusyContent), typeof(object), typeof(RadBusyIndicator));
        public object BusyContent { get => GetValue(BusyContentProperty); set => SetValue(BusyContentProperty, value); }

        public TimeSpan DisplayAfter { get; set; }
        public bool IsIndeterminate { get; set; } = true;
        public double ProgressValue { get; set; }
    }

    public class RadProgressBar : ProgressBar { }

    public class RadRadioButton : RadioButton { }

    public class RadListBox : ListBox
    {
        /// <summary>
        /// DragDropBehavior is only stored here, so a ListBoxDragDropBehavior with AllowReorder set
        /// enables no reordering in this stub, unlike Telerik, where the behavior carries out drag
        /// and drop of the list's items.
        /// </summary>
        public static readonly DependencyProperty DragDropBehaviorProperty = DependencyProperty.Register(nameof(DragDropBehavior), typeof(object), typeof(RadListBox));
        public object DragDropBehavior { get => GetValue(DragDropBehaviorProperty); set => SetValue(DragDropBehaviorProperty, value); }
    }

    public class RadListBoxItem : ListBoxItem { }

    /// <summary>Button that opens <see cref="DropDownContent"/> in a popup.</summary>
    public class RadDropDownButton : ToggleButton
    {
        private readonly Popup _popup;

        public RadDropDownButton()
        {
            _popup = new Popup { PlacementTarget = this, Placement = PlacementMode.Bottom, StaysOpen = false };
            _popup.Closed += (s, e) => { IsOpen = false; DropDownClosed?.Invoke(this, new RadRoutedEventArgs()); };
        }

        public static readonly DependencyProperty DropDownContentProperty = DependencyProperty.Register(nameof(DropDownContent), typeof(object), typeof(RadDropDownButton),
            new PropertyMetadata(null, (d, e) => ((RadDropDownButton)d)._popup.Child = e.NewValue as UIElement ?? new ContentControl { Content = e.NewValue }));
        public object DropDownContent { get => GetValue(DropDownContentProperty); set => SetValue(DropDownContentProperty, value); }

        public static readonly DependencyProperty IsOpenProperty = DependencyProperty.Register(nameof(IsOpen), typeof(bool), typeof(RadDropDownButton),
            new FrameworkPropertyMetadata(false, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, (d, e) => ((RadDropDownButton)d).OnIsOpenChanged((bool)e.NewValue)));
        public bool IsOpen { get => (bool)GetValue(IsOpenProperty); set => SetValue(IsOpenProperty, value); }

        public event RadRoutedEventHandler DropDownOpening;
        public event RadRoutedEventHandler DropDownOpened;
        public event RadRoutedEventHandler DropDownClosed;

        protected override void OnClick()
        {
            base.OnClick();
            IsOpen = !IsOpen;
        }

        private void OnIsOpenChanged(bool open)
        {
            if (open) DropDownOpening?.Invoke(this, new RadRoutedEventArgs());
            _popup.IsOpen = open;
            IsChecked = open;
            if (open) DropDownOpened?.Invoke(this, new RadRoutedEventArgs());
        }
    }

    public class RadToolTip : ToolTip { }

    /// <summary>Attached tool tip (on the WPF ToolTipService).</summary>
    public static class RadToolTipService
    {
        public static readonly DependencyProperty ToolTipContentProperty = DependencyProperty.RegisterAttached("ToolTipContent", typeof(object), typeof(RadToolTipService),
            new PropertyMetadata(null, (d, e) => ToolTipService.SetToolTip(d, e.NewValue)));
        public static object GetToolTipContent(DependencyObject d) => d.GetValue(ToolTipContentProperty);
        public static void SetToolTipContent(DependencyObject d, object value) => d.SetValue(ToolTipContentProperty, value);

        public static readonly DependencyProperty ToolTipProperty = DependencyProperty.RegisterAttached("ToolTip", typeof(object), typeof(RadToolTipService),
            new PropertyMetadata(null, (d, e) => ToolTipService.SetToolTip(d, e.NewValue)));
        public static object GetToolTip(DependencyObject d) => d.GetValue(ToolTipProperty);
        public static void SetToolTip(DependencyObject d, object value) => d.SetValue(ToolTipProperty, value);
    }

    /// <summary>Tab key leaves the element (WPF KeyboardNavigation.TabNavigation = Continue).</summary>
    public static class TabOutBehavior
    {
        public static readonly DependencyProperty IsEnabledProperty = DependencyProperty.RegisterAttached("IsEnabled", typeof(bool), typeof(TabOutBehavior),
            new PropertyMetadata(false, (d, e) => { if ((bool)e.NewValue) System.Windows.Input.KeyboardNavigation.SetTabNavigation(d, System.Windows.Input.KeyboardNavigationMode.Continue); }));
        public static bool GetIsEnabled(DependencyObject d) => (bool)d.GetValue(IsEnabledProperty);
        public static void SetIsEnabled(DependencyObject d, bool value) => d.SetValue(IsEnabledProperty, value);
    }

    public enum FluidContentControlState { Small, Normal, Large }
    public enum ContentChangeMode { OnSizeChanged, Manual }

    /// <summary>Shows SmallContent, Content or LargeContent by <see cref="State"/>.</summary>
    public class RadFluidContentControl : ContentControl
    {
        /// <summary>
        /// SmallContent and LargeContent are never shown and ContentChangeMode is ignored, so this
        /// stub always shows Content whatever State holds. Telerik shows the content that matches
        /// State and, in OnSizeChanged mode, sets State from the control's size.
        /// </summary>
        public object SmallContent { get; set; }
        public object LargeContent { get; set; }
        public ContentChangeMode ContentChangeMode { get; set; }

        public static readonly DependencyProperty StateProperty = DependencyProperty.Register(nameof(State), typeof(FluidContentControlState), typeof(RadFluidContentControl),
            new PropertyMetadata(FluidContentControlState.Normal));
        public FluidContentControlState State { get => (FluidContentControlState)GetValue(StateProperty); set => SetValue(StateProperty, value); }
    }

    /// <summary>
    /// New content appears at once in this stub, with no transition animation, unlike Telerik.
    /// </summary>
    public class RadTransitionControl : ContentControl { }

    /// <summary>Name under which an element is exported (kept only).</summary>
    public static class ElementExportAutomationPeer
    {
        public static readonly DependencyProperty ExportNameProperty = DependencyProperty.RegisterAttached("ExportName", typeof(string), typeof(ElementExportAutomationPeer));
        public static string GetExportName(DependencyObject d) => (string)d.GetValue(ExportNameProperty);
        public static void SetExportName(DependencyObject d, string value) => d.SetValue(ExportNameProperty, value);
    }
}
