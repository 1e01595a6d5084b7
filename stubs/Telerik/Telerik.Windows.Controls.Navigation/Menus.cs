// Stand-in for the commercial Telerik UI for WPF library (assembly Telerik.Windows.Controls.Navigation): plain WPF/.NET code, called members only.
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Media;
using Telerik.Windows;

namespace Telerik.Windows.Controls
{
    public class RadMenu : Menu
    {
        /// <summary>
        /// This is only stored, and the menu keeps WPF's default horizontal layout. In Telerik,
        /// Vertical stacks the top-level items.
        /// </summary>
        public Orientation Orientation { get; set; } = Orientation.Horizontal;
    }

    /// <summary>Menu item whose Click / SubmenuOpened carry RadRoutedEventArgs.</summary>
    public class RadMenuItem : MenuItem
    {
        public static readonly new RoutedEvent ClickEvent = EventManager.RegisterRoutedEvent("Click", RoutingStrategy.Bubble, typeof(RadRoutedEventHandler), typeof(RadMenuItem));
        public static readonly new RoutedEvent SubmenuOpenedEvent = EventManager.RegisterRoutedEvent("SubmenuOpened", RoutingStrategy.Bubble, typeof(RadRoutedEventHandler), typeof(RadMenuItem));

        public new event RadRoutedEventHandler Click { add => AddHandler(ClickEvent, value); remove => RemoveHandler(ClickEvent, value); }
        public new event RadRoutedEventHandler SubmenuOpened { add => AddHandler(SubmenuOpenedEvent, value); remove => RemoveHandler(SubmenuOpenedEvent, value); }

        public static readonly DependencyProperty IsSeparatorProperty = DependencyProperty.Register(nameof(IsSeparator), typeof(bool), typeof(RadMenuItem),
            new PropertyMetadata(false, (d, e) => { if ((bool)e.NewValue) { ((RadMenuItem)d).IsEnabled = false; ((RadMenuItem)d).Header = new Separator(); } }));
        public bool IsSeparator { get => (bool)GetValue(IsSeparatorProperty); set => SetValue(IsSeparatorProperty, value); }

        protected override void OnClick()
        {
            base.OnClick();
            RaiseEvent(new RadRoutedEventArgs(ClickEvent, this));
        }

        protected override void OnSubmenuOpened(RoutedEventArgs e)
        {
            base.OnSubmenuOpened(e);
            RaiseEvent(new RadRoutedEventArgs(SubmenuOpenedEvent, this));
        }
    }

    public class RadMenuSeparatorItem : Separator { }

    /// <summary>Context menu; remembers the element that was right-clicked (<see cref="GetClickedElement{T}"/>).</summary>
    public class RadContextMenu : ContextMenu
    {
        public static readonly RoutedEvent OpeningEvent = EventManager.RegisterRoutedEvent("Opening", RoutingStrategy.Bubble, typeof(RadRoutedEventHandler), typeof(RadContextMenu));
        public event RadRoutedEventHandler Opening { add => AddHandler(OpeningEvent, value); remove => RemoveHandler(OpeningEvent, value); }

        public static readonly RoutedEvent ItemClickEvent = EventManager.RegisterRoutedEvent("ItemClick", RoutingStrategy.Bubble, typeof(RadRoutedEventHandler), typeof(RadContextMenu));
        /// <summary>A menu item of this menu was clicked (OriginalSource is the item).</summary>
        public event RadRoutedEventHandler ItemClick { add => AddHandler(ItemClickEvent, value); remove => RemoveHandler(ItemClickEvent, value); }

        public RadContextMenu()
        {
            AddHandler(RadMenuItem.ClickEvent, new RadRoutedEventHandler((s, e) => RaiseEvent(new RadRoutedEventArgs(ItemClickEvent, e.OriginalSource))));
        }

        private DependencyObject _clicked;

        public static readonly new DependencyProperty ContextMenuProperty = DependencyProperty.RegisterAttached("ContextMenu", typeof(RadContextMenu), typeof(RadContextMenu),
            new PropertyMetadata(null, (d, e) => { if (d is FrameworkElement fe) fe.ContextMenu = (ContextMenu)e.NewValue; }));
        public static RadContextMenu GetContextMenu(DependencyObject d) => (RadContextMenu)d.GetValue(ContextMenuProperty);
        public static void SetContextMenu(DependencyObject d, RadContextMenu value) => d.SetValue(ContextMenuProperty, value);

        public static readonly DependencyProperty UIElementProperty = DependencyProperty.Register(nameof(UIElement), typeof(UIElement), typeof(RadContextMenu));
        /// <summary>The element the menu belongs to.</summary>
        public UIElement UIElement { get => (UIElement)GetValue(UIElementProperty); private set => SetValue(UIElementProperty, value); }

        public CornerRadius CornerRadius { get; set; }
        public double ItemHeight { get; set; }

        public T GetClickedElement<T>() where T : DependencyObject
            => _clicked is T t ? t : _clicked?.ParentOfType<T>();

        protected override void OnOpened(RoutedEventArgs e)
        {
            UIElement = PlacementTarget;
            _clicked = PlacementTarget != null ? PlacementTarget.InputHitTest(Mouse.GetPosition(PlacementTarget)) as DependencyObject : null;
            var opening = new RadRoutedEventArgs(OpeningEvent, this);
            RaiseEvent(opening);
            if (opening.Handled) { IsOpen = false; return; }
            base.OnOpened(e);
        }
    }

    public class RadToolBar : ToolBar
    {
        public System.Collections.ObjectModel.Collection<object> OverflowContent { get; } = new System.Collections.ObjectModel.Collection<object>();
    }
}
