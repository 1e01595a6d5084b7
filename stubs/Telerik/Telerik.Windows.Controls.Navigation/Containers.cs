// Stand-in for the commercial Telerik UI for WPF library (assembly Telerik.Windows.Controls.Navigation): plain WPF/.NET code, called members only.
using System.Collections;
using System.Collections.ObjectModel;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using Telerik.Windows;

namespace Telerik.Windows.Controls
{
    /// <summary>Tab control whose SelectionChanged carries RadSelectionChangedEventArgs.</summary>
    public class RadTabControl : TabControl
    {
        public static readonly new RoutedEvent SelectionChangedEvent = EventManager.RegisterRoutedEvent("SelectionChanged", RoutingStrategy.Bubble, typeof(RadSelectionChangedEventHandler), typeof(RadTabControl));
        public new event RadSelectionChangedEventHandler SelectionChanged { add => AddHandler(SelectionChangedEvent, value); remove => RemoveHandler(SelectionChangedEvent, value); }

        protected override void OnSelectionChanged(SelectionChangedEventArgs e)
        {
            base.OnSelectionChanged(e);
            RaiseEvent(new RadSelectionChangedEventArgs(SelectionChangedEvent, e.RemovedItems, e.AddedItems));
        }
    }

    public class RadTabItem : TabItem { }

    public class RadOutlookBar : TabControl { }

    public class RadOutlookBarItem : TabItem { }

    public class RadPanelBar : TreeView { }

    /// <summary>Panel bar item whose Collapsed/PreviewCollapsed events carry RadRoutedEventArgs; a handled preview keeps it open.</summary>
    public class RadPanelBarItem : TreeViewItem
    {
        public static readonly new RoutedEvent CollapsedEvent = EventManager.RegisterRoutedEvent("Collapsed", RoutingStrategy.Bubble, typeof(RadRoutedEventHandler), typeof(RadPanelBarItem));
        public static readonly RoutedEvent PreviewCollapsedEvent = EventManager.RegisterRoutedEvent("PreviewCollapsed", RoutingStrategy.Tunnel, typeof(RadRoutedEventHandler), typeof(RadPanelBarItem));
        public new event RadRoutedEventHandler Collapsed { add => AddHandler(CollapsedEvent, value); remove => RemoveHandler(CollapsedEvent, value); }
        public event RadRoutedEventHandler PreviewCollapsed { add => AddHandler(PreviewCollapsedEvent, value); remove => RemoveHandler(PreviewCollapsedEvent, value); }

        protected override void OnCollapsed(RoutedEventArgs e)
        {
            var preview = new RadRoutedEventArgs(PreviewCollapsedEvent, this);
            RaiseEvent(preview);
            if (preview.Handled) { IsExpanded = true; return; }
            base.OnCollapsed(e);
            RaiseEvent(new RadRoutedEventArgs(CollapsedEvent, this));
        }
    }

    /// <summary>Tree view with a multi-selection list and a SelectionChanged event.</summary>
    public class RadTreeView : TreeView
    {
        public static readonly RoutedEvent SelectionChangedEvent = EventManager.RegisterRoutedEvent("SelectionChanged", RoutingStrategy.Bubble, typeof(RadSelectionChangedEventHandler), typeof(RadTreeView));
        public event RadSelectionChangedEventHandler SelectionChanged { add => AddHandler(SelectionChangedEvent, value); remove => RemoveHandler(SelectionChangedEvent, value); }

        public SelectionMode SelectionMode { get; set; }
        public ObservableCollection<object> SelectedItems { get; } = new ObservableCollection<object>();

        /// <summary>A single click on an item opens or closes it.</summary>
        public bool AutoChangeExpandAndCollapseOnSingleClick { get; set; }
        public bool AutoScrollToCurrentItem { get; set; }

        /// <summary>Style of the items' check boxes (kept; the plain tree shows none).</summary>
        public static readonly DependencyProperty CheckBoxStyleProperty = DependencyProperty.Register(nameof(CheckBoxStyle), typeof(Style), typeof(RadTreeView));
        public Style CheckBoxStyle { get => (Style)GetValue(CheckBoxStyleProperty); set => SetValue(CheckBoxStyleProperty, value); }

        protected override void OnPreviewMouseLeftButtonUp(System.Windows.Input.MouseButtonEventArgs e)
        {
            base.OnPreviewMouseLeftButtonUp(e);
            if (AutoChangeExpandAndCollapseOnSingleClick && (e.OriginalSource as DependencyObject)?.ParentOfType<TreeViewItem>() is TreeViewItem item && item.HasItems)
                item.IsExpanded = !item.IsExpanded;
        }

        /// <summary>Selected item, settable and bound two-way by default; setting it selects the item's container.</summary>
        public static readonly new DependencyProperty SelectedItemProperty = DependencyProperty.Register(nameof(SelectedItem), typeof(object), typeof(RadTreeView),
            new FrameworkPropertyMetadata(null, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, (d, e) => ((RadTreeView)d).SelectContainer(e.NewValue)));
        public new object SelectedItem { get => GetValue(SelectedItemProperty); set => SetValue(SelectedItemProperty, value); }

        private void SelectContainer(object item)
        {
            if (item != null && !Equals(base.SelectedItem, item) && FindContainer(this, item) is TreeViewItem container) container.IsSelected = true;
        }

        private static TreeViewItem FindContainer(ItemsControl parent, object item)
        {
            foreach (var child in parent.Items)
            {
                if (!(parent.ItemContainerGenerator.ContainerFromItem(child) is TreeViewItem container)) continue;
                if (Equals(child, item)) return container;
                if (FindContainer(container, item) is TreeViewItem found) return found;
            }
            return null;
        }

        /// <summary>The item reached by the path's segments, level by level: a segment matches an item's text
        /// (the property named by TextSearch.TextPath, else the item's header or ToString()). Opens the items on the way.</summary>
        public RadTreeViewItem GetItemByPath(string path, string separator)
        {
            if (string.IsNullOrEmpty(path)) return null;
            ItemsControl parent = this;
            RadTreeViewItem found = null;
            foreach (var segment in path.Split(new[] { separator }, System.StringSplitOptions.None))
            {
                if (found != null) found.IsExpanded = true;
                parent.ApplyTemplate();
                parent.UpdateLayout();
                found = null;
                foreach (var child in parent.Items)
                {
                    var container = parent.ItemContainerGenerator.ContainerFromItem(child) as RadTreeViewItem ?? child as RadTreeViewItem;
                    if (container != null && string.Equals(ItemText(child), segment)) { found = container; break; }
                }
                if (found == null) return null;
                parent = found;
            }
            return found;
        }

        private string ItemText(object item)
        {
            var textPath = TextSearch.GetTextPath(this);
            if (!string.IsNullOrEmpty(textPath))
                return item?.GetType().GetProperty(textPath)?.GetValue(item)?.ToString();
            return (item is HeaderedItemsControl h ? h.Header : item)?.ToString();
        }

        protected override void OnSelectedItemChanged(RoutedPropertyChangedEventArgs<object> e)
        {
            base.OnSelectedItemChanged(e);
            SelectedItem = e.NewValue;
            var removed = e.OldValue == null ? new object[0] : new[] { e.OldValue };
            var added = e.NewValue == null ? new object[0] : new[] { e.NewValue };
            if (SelectionMode == SelectionMode.Single) SelectedItems.Clear();
            if (e.NewValue != null && !SelectedItems.Contains(e.NewValue)) SelectedItems.Add(e.NewValue);
            RaiseEvent(new RadSelectionChangedEventArgs(SelectionChangedEvent, removed, added));
        }

        protected override DependencyObject GetContainerForItemOverride() => new RadTreeViewItem();
        protected override bool IsItemItsOwnContainerOverride(object item) => item is RadTreeViewItem;
    }

    /// <summary>Tree item whose Selected / Expanded carry RadRoutedEventArgs.</summary>
    public class RadTreeViewItem : TreeViewItem
    {
        public static readonly new RoutedEvent SelectedEvent = EventManager.RegisterRoutedEvent("Selected", RoutingStrategy.Bubble, typeof(RadRoutedEventHandler), typeof(RadTreeViewItem));
        public static readonly new RoutedEvent ExpandedEvent = EventManager.RegisterRoutedEvent("Expanded", RoutingStrategy.Bubble, typeof(RadRoutedEventHandler), typeof(RadTreeViewItem));
        public static readonly new RoutedEvent CollapsedEvent = EventManager.RegisterRoutedEvent("Collapsed", RoutingStrategy.Bubble, typeof(RadRoutedEventHandler), typeof(RadTreeViewItem));
        public new event RadRoutedEventHandler Selected { add => AddHandler(SelectedEvent, value); remove => RemoveHandler(SelectedEvent, value); }
        public new event RadRoutedEventHandler Expanded { add => AddHandler(ExpandedEvent, value); remove => RemoveHandler(ExpandedEvent, value); }
        public new event RadRoutedEventHandler Collapsed { add => AddHandler(CollapsedEvent, value); remove => RemoveHandler(CollapsedEvent, value); }

        public string DefaultImageSrc { get; set; }
        public string SelectedImageSrc { get; set; }
        /// <summary>True for an item directly under the tree (not nested in another item).</summary>
        public bool IsRootItem => ItemsControl.ItemsControlFromItemContainer(this) is TreeView;

        protected override void OnSelected(RoutedEventArgs e) { base.OnSelected(e); RaiseEvent(new RadRoutedEventArgs(SelectedEvent, this)); }
        protected override void OnExpanded(RoutedEventArgs e) { base.OnExpanded(e); RaiseEvent(new RadRoutedEventArgs(ExpandedEvent, this)); }
        protected override void OnCollapsed(RoutedEventArgs e) { base.OnCollapsed(e); RaiseEvent(new RadRoutedEventArgs(CollapsedEvent, this)); }
        protected override DependencyObject GetContainerForItemOverride() => new RadTreeViewItem();
        protected override bool IsItemItsOwnContainerOverride(object item) => item is RadTreeViewItem;
    }

    public enum TileViewItemState { Restored, Maximized, Minimized, Hidden, Normal }
    public enum TileViewMaximizeMode { Zero, ZeroOrOne, One }

    /// <summary>Tiles in a uniform grid; one tile may be maximized (the others are then minimized).</summary>
    public class RadTileView : ListBox
    {
        public static readonly RoutedEvent TileStateChangedEvent = EventManager.RegisterRoutedEvent("TileStateChanged", RoutingStrategy.Bubble, typeof(RadRoutedEventHandler), typeof(RadTileView));
        public static readonly RoutedEvent TilesStateChangedEvent = EventManager.RegisterRoutedEvent("TilesStateChanged", RoutingStrategy.Bubble, typeof(RadRoutedEventHandler), typeof(RadTileView));
        public event RadRoutedEventHandler TileStateChanged { add => AddHandler(TileStateChangedEvent, value); remove => RemoveHandler(TileStateChangedEvent, value); }
        public event RadRoutedEventHandler TilesStateChanged { add => AddHandler(TilesStateChangedEvent, value); remove => RemoveHandler(TilesStateChangedEvent, value); }
        public event SelectionChangedEventHandler TileSelectionChanged { add => SelectionChanged += value; remove => SelectionChanged -= value; }

        public RadTileView()
        {
            ItemsPanel = new ItemsPanelTemplate(new FrameworkElementFactory(typeof(UniformGrid)));
            AddHandler(TileStateChangedEvent, new RadRoutedEventHandler(OnTileStateChanged));
        }

        public TileViewMaximizeMode MaximizeMode { get; set; } = TileViewMaximizeMode.ZeroOrOne;
        public bool IsItemSwappingEnabled { get; set; }
        public bool IsSelectionEnabled { get; set; } = true;
        public int ColumnsCount { get; set; }
        public GridLength RowHeight { get; set; }
        public GridLength ColumnWidth { get; set; }
        public GridLength MinimizedRowHeight { get; set; }
        public GridLength MinimizedColumnWidth { get; set; }
        public Style ItemHeaderStyle { get; set; }
        public Style GroupHeaderStyle { get; set; }
        public DataTemplate ContentTemplate { get; set; }

        /// <summary>The maximized tile (its item), if any.</summary>
        public object MaximizedItem
        {
            get
            {
                foreach (var item in Items)
                    if ((item as RadTileViewItem ?? ItemContainerGenerator.ContainerFromItem(item) as RadTileViewItem)?.TileState == TileViewItemState.Maximized) return item;
                return null;
            }
        }

        private bool _adjusting;

        private void OnTileStateChanged(object sender, RadRoutedEventArgs e)
        {
            if (_adjusting || !(e.OriginalSource is RadTileViewItem changed)) return;
            _adjusting = true;
            try
            {
                foreach (var item in Items)
                {
                    var tile = item as RadTileViewItem ?? ItemContainerGenerator.ContainerFromItem(item) as RadTileViewItem;
                    if (tile == null || tile == changed) continue;
                    if (changed.TileState == TileViewItemState.Maximized) tile.TileState = TileViewItemState.Minimized;
                    else if (changed.TileState == TileViewItemState.Restored) tile.TileState = TileViewItemState.Restored;
                }
            }
            finally { _adjusting = false; }
            RaiseEvent(new RadRoutedEventArgs(TilesStateChangedEvent, this));
        }

        protected override DependencyObject GetContainerForItemOverride() => new RadTileViewItem { ContentTemplate = ContentTemplate };
        protected override bool IsItemItsOwnContainerOverride(object item) => item is RadTileViewItem;
    }

    /// <summary>Header of a group of tiles (styled by RadTileView.GroupHeaderStyle).</summary>
    public class RadTileViewItemGroupHeader : HeaderedContentControl { }
    /// <summary>Header of one tile (styled by RadTileView.ItemHeaderStyle).</summary>
    public class RadTileViewItemHeader : ContentControl { }

    public class RadTileViewItem : ListBoxItem
    {
        public static readonly RoutedEvent TileStateChangedEvent = RadTileView.TileStateChangedEvent.AddOwner(typeof(RadTileViewItem));
        public event RadRoutedEventHandler TileStateChanged { add => AddHandler(TileStateChangedEvent, value); remove => RemoveHandler(TileStateChangedEvent, value); }

        public static readonly DependencyProperty TileStateProperty = DependencyProperty.Register(nameof(TileState), typeof(TileViewItemState), typeof(RadTileViewItem),
            new FrameworkPropertyMetadata(TileViewItemState.Restored, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault,
                (d, e) => ((RadTileViewItem)d).RaiseEvent(new RadRoutedEventArgs(TileStateChangedEvent, d))));
        public TileViewItemState TileState { get => (TileViewItemState)GetValue(TileStateProperty); set => SetValue(TileStateProperty, value); }

        /// <summary>The tile's place in the tile view (0 = first).</summary>
        public static readonly DependencyProperty PositionProperty = DependencyProperty.Register(nameof(Position), typeof(int), typeof(RadTileViewItem));
        public int Position { get => (int)GetValue(PositionProperty); set => SetValue(PositionProperty, value); }

        public static readonly DependencyProperty HeaderProperty = DependencyProperty.Register(nameof(Header), typeof(object), typeof(RadTileViewItem));
        public object Header { get => GetValue(HeaderProperty); set => SetValue(HeaderProperty, value); }
    }
}
