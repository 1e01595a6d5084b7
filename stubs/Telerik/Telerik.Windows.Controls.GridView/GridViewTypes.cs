// Stand-in for the commercial Telerik UI for WPF library (assembly Telerik.Windows.Controls.GridView): plain WPF/.NET code, called members only.
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Globalization;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Input;
using Telerik.Windows.Controls.GridView;
using Telerik.Windows.Data;

namespace Telerik.Windows.Controls
{
    public enum GridViewLengthUnitType { Auto, Pixel, SizeToCells, SizeToHeader, Star }

    /// <summary>Column width; converts to and from the WPF DataGridLength.</summary>
    [TypeConverter(typeof(GridViewLengthConverter))]
    public struct GridViewLength
    {
        public GridViewLength(double pixels) : this(pixels, GridViewLengthUnitType.Pixel) { }
        public GridViewLength(double value, GridViewLengthUnitType type) { Value = value; UnitType = type; }
        public double Value { get; }
        public GridViewLengthUnitType UnitType { get; }
        public static GridViewLength Auto => new GridViewLength(1, GridViewLengthUnitType.Auto);

        public static implicit operator DataGridLength(GridViewLength l)
            => new DataGridLength(l.Value, (DataGridLengthUnitType)Enum.Parse(typeof(DataGridLengthUnitType), l.UnitType.ToString()));
        public static implicit operator GridViewLength(DataGridLength l)
            => new GridViewLength(l.Value, (GridViewLengthUnitType)Enum.Parse(typeof(GridViewLengthUnitType), l.UnitType.ToString()));
        public static implicit operator GridViewLength(double pixels) => new GridViewLength(pixels);

        public override string ToString() => new DataGridLengthConverter().ConvertToInvariantString((DataGridLength)this);
        public static bool operator ==(GridViewLength a, GridViewLength b) => a.Value == b.Value && a.UnitType == b.UnitType;
        public static bool operator !=(GridViewLength a, GridViewLength b) => !(a == b);
        public override bool Equals(object obj) => obj is GridViewLength l && l == this;
        public override int GetHashCode() => Value.GetHashCode() ^ (int)UnitType;
    }

    /// <summary>The grid's columns, also by UniqueName (kept in step with the DataGrid's own column list).</summary>
    public class GridViewColumnCollection : ObservableCollection<GridViewColumn>
    {
        public GridViewColumn this[string uniqueName] => this.FirstOrDefault(c => c.UniqueName == uniqueName);
    }

    public class GridViewColumnGroup : DependencyObject
    {
        public string Name { get; set; }
        public static readonly DependencyProperty HeaderProperty = DependencyProperty.Register(nameof(Header), typeof(object), typeof(GridViewColumnGroup));
        public object Header { get => GetValue(HeaderProperty); set => SetValue(HeaderProperty, value); }
    }

    /// <summary>Cell of a grid: the item and the column.</summary>
    public class GridViewCellInfo
    {
        public GridViewCellInfo(object item, GridViewColumn column) { Item = item; Column = column; }
        public GridViewCellInfo(object item, GridViewColumn column, GridViewDataControl dataControl) : this(item, column) { }
        public GridViewCellInfo(GridViewCell cell) : this(cell.DataContext, cell.Column as GridViewColumn) { }
        public object Item { get; }
        public GridViewColumn Column { get; }
    }

    public enum GridViewClipboardCopyMode { None = 0, Cells = 1, Header = 2, Footer = 4, SkipEmptyRows = 8, ExcludeHeaders = 16, Default = 3, All = 7 }
    public enum GridViewClipboardPasteMode { Disabled = 0, Cells = 1, UpdateValues = 2, Default = 1 }
    public enum ColumnSortMode { Single, Multiple, None }
    public enum ScrollUpdateMode { RealTime, Deferred }
    public enum GridViewEditMode { Inline, None }
    public enum GridViewEditTriggers { None = 0, CellClick = 1, CurrentCellClick = 2, F2 = 4, TextInput = 8, Default = 14 }
    public enum GridViewUserGroupMode { Enabled, Disabled }
    public enum GroupRenderMode { Nested, Flat }

    /// <summary>Grid commands; RadGridView binds them to its own actions.</summary>
    public static class RadGridViewCommands
    {
        public static readonly RoutedUICommand BeginEdit = new RoutedUICommand("BeginEdit", "BeginEdit", typeof(RadGridViewCommands));
        public static readonly RoutedUICommand CommitEdit = new RoutedUICommand("CommitEdit", "CommitEdit", typeof(RadGridViewCommands));
        public static readonly RoutedUICommand CancelRowEdit = new RoutedUICommand("CancelRowEdit", "CancelRowEdit", typeof(RadGridViewCommands));
        public static readonly RoutedUICommand MoveUp = new RoutedUICommand("MoveUp", "MoveUp", typeof(RadGridViewCommands));
        public static readonly RoutedUICommand MoveDown = new RoutedUICommand("MoveDown", "MoveDown", typeof(RadGridViewCommands));
        public static readonly RoutedUICommand MoveNext = new RoutedUICommand("MoveNext", "MoveNext", typeof(RadGridViewCommands));
        public static readonly RoutedUICommand MovePrevious = new RoutedUICommand("MovePrevious", "MovePrevious", typeof(RadGridViewCommands));
        public static readonly RoutedUICommand MoveLeft = new RoutedUICommand("MoveLeft", "MoveLeft", typeof(RadGridViewCommands));
        public static readonly RoutedUICommand MoveRight = new RoutedUICommand("MoveRight", "MoveRight", typeof(RadGridViewCommands));
        public static readonly RoutedUICommand MovePageUp = new RoutedUICommand("MovePageUp", "MovePageUp", typeof(RadGridViewCommands));
        public static readonly RoutedUICommand MovePageDown = new RoutedUICommand("MovePageDown", "MovePageDown", typeof(RadGridViewCommands));
        public static readonly RoutedUICommand SelectCurrentUnit = new RoutedUICommand("SelectCurrentUnit", "SelectCurrentUnit", typeof(RadGridViewCommands));
        public static readonly RoutedUICommand Delete = new RoutedUICommand("Delete", "Delete", typeof(RadGridViewCommands));
    }

    public interface IKeyboardCommandProvider
    {
        IEnumerable<ICommand> ProvideCommandsForKey(Key key);
    }

    /// <summary>The grid's commands for a key (Enter, F2, arrows, page keys, Tab, Escape).</summary>
    public class DefaultKeyboardCommandProvider : IKeyboardCommandProvider
    {
        public DefaultKeyboardCommandProvider(GridViewDataControl grid) { Grid = grid; }
        protected GridViewDataControl Grid { get; }

        public virtual IEnumerable<ICommand> ProvideCommandsForKey(Key key)
        {
            var list = new List<ICommand>();
            // Keys without a case here, such as Home or End, give an empty list in this stub,
            // while Telerik's provider also maps those keys to grid commands.
            switch (key)
            {
                case Key.Enter: list.Add(RadGridViewCommands.CommitEdit); list.Add(RadGridViewCommands.MoveDown); break;
                case Key.F2: list.Add(RadGridViewCommands.BeginEdit); break;
                case Key.Escape: list.Add(RadGridViewCommands.CancelRowEdit); break;
                case Key.Up: list.Add(RadGridViewCommands.MoveUp); break;
                case Key.Down: list.Add(RadGridViewCommands.MoveDown); break;
                case Key.Left: list.Add(RadGridViewCommands.MoveLeft); break;
                case Key.Right: list.Add(RadGridViewCommands.MoveRight); break;
                case Key.PageUp: list.Add(RadGridViewCommands.MovePageUp); break;
                case Key.PageDown: list.Add(RadGridViewCommands.MovePageDown); break;
                case Key.Tab: list.Add(RadGridViewCommands.CommitEdit); list.Add(RadGridViewCommands.MoveNext); break;
                case Key.Delete: list.Add(RadGridViewCommands.Delete); break;
            }
            return list;
        }
    }

    /// <summary>Filter settings of a column (kept only: the stand-in has no filter popup).</summary>
    public static class FilteringControl
    {
        public static readonly DependencyProperty AutoFilterPathProperty = DependencyProperty.RegisterAttached("AutoFilterPath", typeof(string), typeof(FilteringControl));
        public static string GetAutoFilterPath(DependencyObject d) => (string)d.GetValue(AutoFilterPathProperty);
        public static void SetAutoFilterPath(DependencyObject d, string value) => d.SetValue(AutoFilterPathProperty, value);
        public static readonly DependencyProperty IsAutoFilteringAllowedProperty = DependencyProperty.RegisterAttached("IsAutoFilteringAllowed", typeof(bool), typeof(FilteringControl), new PropertyMetadata(true));
        public static bool GetIsAutoFilteringAllowed(DependencyObject d) => (bool)d.GetValue(IsAutoFilteringAllowedProperty);
        public static void SetIsAutoFilteringAllowed(DependencyObject d, bool value) => d.SetValue(IsAutoFilteringAllowedProperty, value);
    }
}

namespace Telerik.Windows.Controls.GridView
{
    /// <summary>Reads "Auto", "*", "2*", "100" (the WPF DataGridLength syntax).</summary>
    public class GridViewLengthConverter : TypeConverter
    {
        private static readonly DataGridLengthConverter Inner = new DataGridLengthConverter();
        public override bool CanConvertFrom(ITypeDescriptorContext context, Type sourceType) => Inner.CanConvertFrom(context, sourceType);
        public override bool CanConvertTo(ITypeDescriptorContext context, Type destinationType) => destinationType == typeof(string) || base.CanConvertTo(context, destinationType);
        public override object ConvertFrom(ITypeDescriptorContext context, CultureInfo culture, object value) => (GridViewLength)(DataGridLength)Inner.ConvertFrom(context, culture, value);
        public override object ConvertTo(ITypeDescriptorContext context, CultureInfo culture, object value, Type destinationType)
            => value is GridViewLength l && destinationType == typeof(string) ? Inner.ConvertTo(context, culture, (DataGridLength)l, destinationType) : base.ConvertTo(context, culture, value, destinationType);
    }

    /// <summary>Base of the grid's rows: their cells.</summary>
    public abstract class GridViewRowItem : DataGridRow
    {
        /// <summary>The row's cells.</summary>
        public IList<GridViewCell> Cells => this.ChildrenOfType<GridViewCell>().ToList();
    }

    /// <summary>Row of the grid (the DataGrid's row container).</summary>
    public class GridViewRow : GridViewRowItem
    {
        /// <summary>Position of the row's item in the grid.</summary>
        public int Index => GetIndex();

        public GridViewDataControl GridViewDataControl => this.ParentOfType<GridViewDataControl>();

        /// <summary>
        /// In this stub IsExpanded only shows or hides the row details through DetailsVisibility;
        /// in Telerik's grid IsExpanded opens the row's hierarchy, which is separate from
        /// DetailsVisibility.
        /// </summary>
        public bool IsExpanded
        {
            get => DetailsVisibility == Visibility.Visible;
            set => DetailsVisibility = value ? Visibility.Visible : Visibility.Collapsed;
        }
    }

    public class GridViewHeaderRow : GridViewRow { }
    public class GridViewFooterRow : GridViewRow { }
    public class GridViewNewRow : GridViewRow { }
    /// <summary>Header cell of a column (target type of header cell styles).</summary>
    public class GridViewHeaderCell : ContentControl { }
    public class GridViewGroupFooterCell : ContentControl { }

    /// <summary>Sort arrow of a column header (styled by InnerTemplate).</summary>
    public class GridViewSortingIndicator : Control
    {
        public static readonly DependencyProperty InnerTemplateProperty = DependencyProperty.Register(nameof(InnerTemplate), typeof(ControlTemplate), typeof(GridViewSortingIndicator));
        public ControlTemplate InnerTemplate { get => (ControlTemplate)GetValue(InnerTemplateProperty); set => SetValue(InnerTemplateProperty, value); }
    }

    /// <summary>Cell of the grid (made by <see cref="GridViewCellsPresenter"/>, target type of CellStyle).</summary>
    public class GridViewCell : DataGridCell
    {
        /// <summary>The cell element at a cell position (Nothing while it is not shown).</summary>
        public static implicit operator GridViewCell(DataGridCellInfo info) => info.Column?.GetCellContent(info.Item)?.Parent as GridViewCell;

        public GridViewRow ParentRow => this.ParentOfType<GridViewRow>();

        /// <summary>Value of the column's bound member for this row.</summary>
        public object Value => Column is GridViewBoundColumnBase b && b.DataMemberBinding is System.Windows.Data.Binding bd && bd.Path != null
            ? MemberPath.GetValue(DataContext, bd.Path.Path) : null;

        public bool IsCurrent => ParentRow?.GridViewDataControl?.CurrentCell.Column == Column && ParentRow?.Item == DataContext;

        protected override void OnPreviewKeyDown(KeyEventArgs e)
        {
            (Column as GridViewColumn)?.RaisePreviewKeyDown(this, e);
            if (!e.Handled) base.OnPreviewKeyDown(e);
        }
    }

    /// <summary>Makes <see cref="GridViewCell"/> cells.</summary>
    public class GridViewCellsPresenter : DataGridCellsPresenter
    {
        protected override DependencyObject GetContainerForItemOverride() => new GridViewCell();
        protected override bool IsItemItsOwnContainerOverride(object item) => item is GridViewCell;
    }

    public class RowLoadedEventArgs : EventArgs
    {
        public RowLoadedEventArgs(GridViewRow row) { Row = row; }
        public GridViewRow Row { get; }
        public object DataElement => Row?.Item;
    }

    public class RowEventArgs : Telerik.Windows.RadRoutedEventArgs
    {
        public RowEventArgs(GridViewRow row) { Row = row; }
        public GridViewRow Row { get; }
    }

    public class GridViewRowDetailsEventArgs : EventArgs
    {
        public GridViewRowDetailsEventArgs(GridViewRow row, FrameworkElement details) { Row = row; DetailsElement = details; }
        public GridViewRow Row { get; }
        public FrameworkElement DetailsElement { get; }
        public Visibility? Visibility => Row?.DetailsVisibility;
    }

    public class GridViewDataLoadingEventArgs : EventArgs { }


    /// <summary>Sorts by a column (its SortMemberPath).</summary>
    public class ColumnSortDescriptor : ISortDescriptor
    {
        public GridViewColumn Column { get; set; }
        public ListSortDirection SortDirection { get; set; }
        public string SortPropertyName => Column?.SortMemberPath;
    }

    /// <summary>Groups by a column (its GroupMemberPath or SortMemberPath).</summary>
    public class ColumnGroupDescriptor : DependencyObject, IGroupDescriptor
    {
        public static readonly DependencyProperty ColumnProperty = DependencyProperty.Register(nameof(Column), typeof(GridViewColumn), typeof(ColumnGroupDescriptor));
        public GridViewColumn Column { get => (GridViewColumn)GetValue(ColumnProperty); set => SetValue(ColumnProperty, value); }
        public ListSortDirection? SortDirection { get; set; }
        /// <summary>Text shown for the group in the grouping panel.</summary>
        public object DisplayContent { get; set; }
        public string GroupPropertyName => (Column as GridViewBoundColumnBase)?.GroupMemberPath ?? Column?.SortMemberPath;
    }

    /// <summary>Filter of a column by its member (the member name only).</summary>
    public class MemberColumnFilterDescriptor
    {
        public MemberColumnFilterDescriptor(string member) { Member = member; }
        public string Member { get; }
    }
}

namespace Telerik.Windows.Controls
{
    using Telerik.Windows.Controls.GridView;

    public class GridViewCurrentCellChangedEventArgs : EventArgs
    {
        public GridViewCurrentCellChangedEventArgs(GridViewCell oldCell, GridViewCell newCell) { OldCell = oldCell; NewCell = newCell; }
        public GridViewCell OldCell { get; }
        public GridViewCell NewCell { get; }
    }

    public class GridViewCellEditEndedEventArgs : Telerik.Windows.RadRoutedEventArgs
    {
        public GridViewCell Cell { get; internal set; }
        public GridViewEditAction EditAction { get; internal set; }
        public FrameworkElement EditingElement { get; internal set; }
        public object NewData { get; internal set; }
        public object OldData { get; internal set; }
    }

    public class GridViewRowEditEndedEventArgs : EventArgs
    {
        public GridViewRow Row { get; internal set; }
        public GridViewEditAction EditAction { get; internal set; }
        public object NewData => Row?.Item;
        public IDictionary<string, object> OldValues { get; internal set; } = new Dictionary<string, object>();
    }

    public class GridViewBeginningEditRoutedEventArgs : Telerik.Windows.RadRoutedEventArgs
    {
        public GridViewCell Cell { get; internal set; }
        public GridViewRow Row { get; internal set; }
        public bool? Cancel { get => Handled; set => Handled = value == true; }
    }

    public class GridViewSortedEventArgs : EventArgs
    {
        public GridViewColumn Column { get; internal set; }
    }

    public class GridViewColumnEventArgs : EventArgs
    {
        public GridViewColumnEventArgs(GridViewColumn column) { Column = column; }
        public GridViewColumn Column { get; }
    }

    public class ColumnWidthChangedEventArgs : GridViewColumnEventArgs
    {
        public ColumnWidthChangedEventArgs(GridViewColumn column) : base(column) { }
    }

    public class GridViewGroupingEventArgs : EventArgs
    {
        public GroupingEventAction Action { get; internal set; }
        public IGroupDescriptor GroupDescriptor { get; internal set; }
        public bool Cancel { get; set; }
    }

    public class GridViewSearchedEventArgs : EventArgs
    {
        public string SearchText { get; internal set; }
    }

    public class GridViewSelectedCellsChangedEventArgs : EventArgs
    {
        public IList<GridViewCellInfo> AddedCells { get; internal set; }
        public IList<GridViewCellInfo> RemovedCells { get; internal set; }
    }

    public enum GridViewEditAction { Cancel, Commit }

    public enum GroupingEventAction { Place, Remove, Move, Sort }
}

namespace Telerik.Windows.Controls
{
    public class GridViewDocumentExportOptions
    {
        public bool AutoFitColumnsWidth { get; set; }
        public bool ShowColumnFooters { get; set; }
        public bool ShowColumnHeaders { get; set; }
        public bool ShowGroupFooters { get; set; }
    }

    /// <summary>The editing members of the grid's item collection (its editable collection view).</summary>
    public static class GridViewItemsExtensions
    {
        public static void EditItem(this ItemCollection items, object item) => ((IEditableCollectionView)items).EditItem(item);
        public static void CommitEdit(this ItemCollection items) => ((IEditableCollectionView)items).CommitEdit();
    }
}
