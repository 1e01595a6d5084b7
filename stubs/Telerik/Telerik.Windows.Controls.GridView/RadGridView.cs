// Stand-in for the commercial Telerik UI for WPF library (assembly Telerik.Windows.Controls.GridView): plain WPF/.NET code, called members only.
using System;
using System.Collections;
using System.Collections.ObjectModel;
using System.Collections.Specialized;
using System.ComponentModel;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Data;
using System.Windows.Input;
using System.Windows.Markup;
using System.Windows.Media;
using System.Windows.Threading;
using Telerik.Windows.Controls.GridView;
using Telerik.Windows.Data;

namespace Telerik.Windows.Controls
{
    /// <summary>Telerik data grid: a plain WPF <see cref="DataGrid"/> with the Telerik names for its settings.</summary>
    public class RadGridView : GridViewDataControl
    {
        /// <summary>Grid commands queued for ExecutePendingCommand.</summary>
        public Collection<ICommand> PendingCommands { get; } = new Collection<ICommand>();

        /// <summary>Runs the queued commands on this grid, in order, and empties the queue.</summary>
        public void ExecutePendingCommand()
        {
            foreach (var command in PendingCommands.ToList())
                if (command is RoutedCommand routed) routed.Execute(null, this); else command.Execute(null);
            PendingCommands.Clear();
        }
    }
}

namespace Telerik.Windows.Controls
{
    /// <summary>Base of the Telerik data controls (items of the grid).</summary>
    public class DataControl : DataGrid { }
}

namespace Telerik.Windows.Controls.GridView
{
    /// <summary>The grid on the WPF DataGrid: Telerik columns, descriptors, events and commands.</summary>
    public class GridViewDataControl : DataControl
    {
        private bool _syncing;
        private GridViewCell _currentCell;

        private const string RowTemplateXaml =
            "<ControlTemplate TargetType='DataGridRow' xmlns='http://schemas.microsoft.com/winfx/2006/xaml/presentation' " +
            "xmlns:p='clr-namespace:System.Windows.Controls.Primitives;assembly=PresentationFramework' " +
            "xmlns:g='clr-namespace:Telerik.Windows.Controls.GridView;assembly=Telerik.Windows.Controls.GridView'>" +
            "<Border Background='{TemplateBinding Background}' BorderBrush='{TemplateBinding BorderBrush}' BorderThickness='{TemplateBinding BorderThickness}' SnapsToDevicePixels='True'>" +
            "<p:SelectiveScrollingGrid><p:SelectiveScrollingGrid.ColumnDefinitions><ColumnDefinition Width='Auto'/><ColumnDefinition Width='*'/></p:SelectiveScrollingGrid.ColumnDefinitions>" +
            "<p:SelectiveScrollingGrid.RowDefinitions><RowDefinition Height='*'/><RowDefinition Height='Auto'/></p:SelectiveScrollingGrid.RowDefinitions>" +
            "<g:GridViewCellsPresenter Grid.Column='1' ItemsPanel='{TemplateBinding ItemsPanel}' SnapsToDevicePixels='{TemplateBinding SnapsToDevicePixels}'/>" +
            "<p:DataGridDetailsPresenter Grid.Column='1' Grid.Row='1' Visibility='{TemplateBinding DetailsVisibility}'/>" +
            "<p:DataGridRowHeader Grid.RowSpan='2' p:SelectiveScrollingGrid.SelectiveScrollingOrientation='Vertical'/>" +
            "</p:SelectiveScrollingGrid></Border></ControlTemplate>";

        private const string GroupStyleXaml =
            "<GroupStyle xmlns='http://schemas.microsoft.com/winfx/2006/xaml/presentation'><GroupStyle.ContainerStyle><Style TargetType='GroupItem'>" +
            "<Setter Property='Template'><Setter.Value><ControlTemplate TargetType='GroupItem'>" +
            "<Expander IsExpanded='{Binding AreGroupsExpanded, RelativeSource={RelativeSource AncestorType=DataGrid}, Mode=OneWay}'>" +
            "<Expander.Header><StackPanel Orientation='Horizontal'><TextBlock Text='{Binding Name}' FontWeight='Bold'/><TextBlock Text='{Binding ItemCount, StringFormat=\" ({0})\"}'/></StackPanel></Expander.Header>" +
            "<ItemsPresenter/></Expander></ControlTemplate></Setter.Value></Setter></Style></GroupStyle.ContainerStyle></GroupStyle>";

        private static ControlTemplate _rowTemplate;

        /// <summary>The grid's data (typed object as on the real control; a sequence is shown row by row).</summary>
        public new object ItemsSource { get => base.ItemsSource; set => base.ItemsSource = (IEnumerable)value; }

        public GridViewDataControl()
        {
            SelectedItems = new ObservableCollection<object>();
            SelectedItems.CollectionChanged += OnOwnSelectedItemsChanged;
            Columns = new GridViewColumnCollection();
            Columns.CollectionChanged += OnOwnColumnsChanged;
            GroupDescriptors.CollectionChanged += (s, e) => ApplyDescriptors();
            SortDescriptors.CollectionChanged += (s, e) => ApplyDescriptors();
            FilterDescriptors.CollectionChanged += (s, e) => ApplyDescriptors();
            base.SelectionChanged += OnBaseSelectionChanged;
            base.CurrentCellChanged += OnBaseCurrentCellChanged;
            LoadingRow += (s, e) => RowLoaded?.Invoke(this, new RowLoadedEventArgs(e.Row as GridViewRow));
            UnloadingRow += (s, e) => RowUnloaded?.Invoke(this, new RowLoadedEventArgs(e.Row as GridViewRow));
            base.LoadingRowDetails += (s, e) => LoadingRowDetails?.Invoke(this, new GridViewRowDetailsEventArgs(e.Row as GridViewRow, e.DetailsElement));
            base.RowDetailsVisibilityChanged += (s, e) => RowDetailsVisibilityChanged?.Invoke(this, new GridViewRowDetailsEventArgs(e.Row as GridViewRow, e.DetailsElement));
            base.BeginningEdit += OnBaseBeginningEdit;
            CellEditEnding += OnBaseCellEditEnding;
            RowEditEnding += OnBaseRowEditEnding;
            base.Sorting += (s, e) => Dispatcher.BeginInvoke(new Action(() => Sorted?.Invoke(this, new GridViewSortedEventArgs { Column = e.Column as GridViewColumn })));
            base.ColumnReordered += (s, e) => ColumnReordered?.Invoke(this, new GridViewColumnEventArgs(e.Column as GridViewColumn));
            base.SelectedCellsChanged += (s, e) => SelectedCellsChanged?.Invoke(this, new GridViewSelectedCellsChangedEventArgs
            {
                AddedCells = e.AddedCells.Select(c => new GridViewCellInfo(c.Item, c.Column as GridViewColumn)).ToList(),
                RemovedCells = e.RemovedCells.Select(c => new GridViewCellInfo(c.Item, c.Column as GridViewColumn)).ToList()
            });
            MouseDoubleClick += (s, e) =>
            {
                var row = (e.OriginalSource as DependencyObject)?.ParentOfType<GridViewRow>();
                if (row != null) RowActivated?.Invoke(this, new RowEventArgs(row));
            };
            PreviewKeyDown += OnPreviewKeyDownCommands;
            CommandBindings.Add(new CommandBinding(RadGridViewCommands.BeginEdit, (s, e) => BeginEdit()));
            CommandBindings.Add(new CommandBinding(RadGridViewCommands.CommitEdit, (s, e) => CommitEdit(DataGridEditingUnit.Row, true)));
            CommandBindings.Add(new CommandBinding(RadGridViewCommands.CancelRowEdit, (s, e) => CancelEdit(DataGridEditingUnit.Row)));
            CommandBindings.Add(new CommandBinding(RadGridViewCommands.MoveUp, (s, e) => MoveRow(-1)));
            CommandBindings.Add(new CommandBinding(RadGridViewCommands.MoveDown, (s, e) => MoveRow(1)));
            CommandBindings.Add(new CommandBinding(RadGridViewCommands.MovePageUp, (s, e) => MoveRow(-10)));
            CommandBindings.Add(new CommandBinding(RadGridViewCommands.MovePageDown, (s, e) => MoveRow(10)));
            CommandBindings.Add(new CommandBinding(RadGridViewCommands.MoveNext, (s, e) => MoveColumn(1)));
            CommandBindings.Add(new CommandBinding(RadGridViewCommands.MoveRight, (s, e) => MoveColumn(1)));
            CommandBindings.Add(new CommandBinding(RadGridViewCommands.MovePrevious, (s, e) => MoveColumn(-1)));
            CommandBindings.Add(new CommandBinding(RadGridViewCommands.MoveLeft, (s, e) => MoveColumn(-1)));
            CommandBindings.Add(new CommandBinding(RadGridViewCommands.SelectCurrentUnit, (s, e) => { if (CurrentItem != null) SelectedItem = CurrentItem; }));
            CommandBindings.Add(new CommandBinding(RadGridViewCommands.Delete, (s, e) => DataGrid.DeleteCommand.Execute(null, this)));
            if (_rowTemplate == null) _rowTemplate = (ControlTemplate)XamlReader.Parse(RowTemplateXaml);
            RowStyle = null;
            GroupStyle.Add((GroupStyle)XamlReader.Parse(GroupStyleXaml));
        }

        protected override DependencyObject GetContainerForItemOverride() => new GridViewRow { Template = _rowTemplate };
        protected override bool IsItemItsOwnContainerOverride(object item) => item is GridViewRow;

        // ---- Telerik events ----
        public new event SelectionChangeEventHandler SelectionChanged;
        public new event EventHandler<GridViewCurrentCellChangedEventArgs> CurrentCellChanged;
        public event EventHandler<RowLoadedEventArgs> RowLoaded;
        public event EventHandler<RowLoadedEventArgs> RowUnloaded;
        public new event EventHandler<GridViewRowDetailsEventArgs> LoadingRowDetails;
        public new event EventHandler<GridViewRowDetailsEventArgs> RowDetailsVisibilityChanged;
        public new event EventHandler<GridViewBeginningEditRoutedEventArgs> BeginningEdit;
        public event EventHandler<GridViewCellEditEndedEventArgs> CellEditEnded;
        public event EventHandler<GridViewRowEditEndedEventArgs> RowEditEnded;
        public event EventHandler<RowEventArgs> RowActivated;
        public event EventHandler DataLoaded;
        public event EventHandler<GridViewDataLoadingEventArgs> DataLoading;
        public event EventHandler<GridViewSortedEventArgs> Sorted;
        public new event EventHandler<GridViewColumnEventArgs> ColumnReordered;
        public event EventHandler<ColumnWidthChangedEventArgs> ColumnWidthChanged;
        public new event EventHandler<GridViewSelectedCellsChangedEventArgs> SelectedCellsChanged;
        public event EventHandler<GridViewGroupingEventArgs> Grouping;
        public event EventHandler<GridViewSearchedEventArgs> Searched;

        // ---- collections ----
        /// <summary>The selected items (kept in step with the grid's own selection both ways).</summary>
        public new ObservableCollection<object> SelectedItems { get; }
        public new GridViewColumnCollection Columns { get; }
        public GroupDescriptorCollection GroupDescriptors { get; } = new GroupDescriptorCollection();
        public int GroupCount => GroupDescriptors.Count;
        public SortDescriptorCollection SortDescriptors { get; } = new SortDescriptorCollection();
        public FilterDescriptorCollection FilterDescriptors { get; } = new FilterDescriptorCollection();
        public ObservableCollection<GridViewColumnGroup> ColumnGroups { get; } = new ObservableCollection<GridViewColumnGroup>();
        public IKeyboardCommandProvider KeyboardCommandProvider { get; set; }

        // ---- settings ----
        public static readonly DependencyProperty ShowGroupPanelProperty = Reg(nameof(ShowGroupPanel), true);
        public bool ShowGroupPanel { get => (bool)GetValue(ShowGroupPanelProperty); set => SetValue(ShowGroupPanelProperty, value); }

        public static readonly DependencyProperty RowIndicatorVisibilityProperty = DependencyProperty.Register(nameof(RowIndicatorVisibility), typeof(Visibility), typeof(GridViewDataControl),
            new PropertyMetadata(Visibility.Visible, (d, e) => ((GridViewDataControl)d).UpdateHeaders()));
        /// <summary>Row indicator = the row header column of the DataGrid.</summary>
        public Visibility RowIndicatorVisibility { get => (Visibility)GetValue(RowIndicatorVisibilityProperty); set => SetValue(RowIndicatorVisibilityProperty, value); }

        public static readonly DependencyProperty ShowColumnHeadersProperty = DependencyProperty.Register(nameof(ShowColumnHeaders), typeof(bool), typeof(GridViewDataControl),
            new PropertyMetadata(true, (d, e) => ((GridViewDataControl)d).UpdateHeaders()));
        public bool ShowColumnHeaders { get => (bool)GetValue(ShowColumnHeadersProperty); set => SetValue(ShowColumnHeadersProperty, value); }

        private void UpdateHeaders() => HeadersVisibility = (RowIndicatorVisibility == Visibility.Visible ? DataGridHeadersVisibility.Row : 0) | (ShowColumnHeaders ? DataGridHeadersVisibility.Column : 0);

        public static readonly new DependencyProperty SelectionModeProperty = DependencyProperty.Register(nameof(SelectionMode), typeof(SelectionMode), typeof(GridViewDataControl),
            new PropertyMetadata(SelectionMode.Single, (d, e) => ((DataGrid)d).SelectionMode =
                (SelectionMode)e.NewValue == SelectionMode.Single ? DataGridSelectionMode.Single : DataGridSelectionMode.Extended));
        /// <summary>Telerik's selection mode (Single / Multiple / Extended) on the DataGrid's Single / Extended.</summary>
        public new SelectionMode SelectionMode { get => (SelectionMode)GetValue(SelectionModeProperty); set => SetValue(SelectionModeProperty, value); }

        public static readonly DependencyProperty IsBusyProperty = DependencyProperty.Register(nameof(IsBusy), typeof(bool), typeof(GridViewDataControl),
            new PropertyMetadata(false, (d, e) => ((UIElement)d).IsEnabled = !(bool)e.NewValue));
        /// <summary>While busy the grid takes no input.</summary>
        public bool IsBusy { get => (bool)GetValue(IsBusyProperty); set => SetValue(IsBusyProperty, value); }

        public static readonly DependencyProperty AreGroupsExpandedProperty = Reg(nameof(AreGroupsExpanded), true);
        /// <summary>Whether the group expanders are open (AutoExpandGroups, ExpandAllGroups, CollapseAllGroups).</summary>
        public bool AreGroupsExpanded { get => (bool)GetValue(AreGroupsExpandedProperty); set => SetValue(AreGroupsExpandedProperty, value); }
        public bool AutoExpandGroups { get => AreGroupsExpanded; set => AreGroupsExpanded = value; }

        public static readonly DependencyProperty IsFilteringAllowedProperty = Reg(nameof(IsFilteringAllowed), true);
        public bool IsFilteringAllowed { get => (bool)GetValue(IsFilteringAllowedProperty); set => SetValue(IsFilteringAllowedProperty, value); }

        public Brush AlternateRowBackground { get => AlternatingRowBackground; set { AlternatingRowBackground = value; if (AlternationCount < 2) AlternationCount = 2; } }
        public bool CanUserInsertRows { get => CanUserAddRows; set => CanUserAddRows = value; }
        public bool IsSortingAllowed { get => CanUserSortColumns; set => CanUserSortColumns = value; }
        public new GridViewClipboardCopyMode ClipboardCopyMode
        {
            get => base.ClipboardCopyMode == DataGridClipboardCopyMode.None ? GridViewClipboardCopyMode.None : GridViewClipboardCopyMode.Cells;
            set => base.ClipboardCopyMode = value == GridViewClipboardCopyMode.None ? DataGridClipboardCopyMode.None
                : (value & GridViewClipboardCopyMode.Header) != 0 ? DataGridClipboardCopyMode.IncludeHeader : DataGridClipboardCopyMode.ExcludeHeader;
        }
        public GridViewClipboardPasteMode ClipboardPasteMode { get; set; }
        public ColumnSortMode ColumnSortMode { get; set; }
        public ScrollUpdateMode ScrollMode { get; set; }
        public GridViewEditMode UserEditMode { get; set; }
        public GridViewUserGroupMode UserGroupMode { get; set; }
        public GroupRenderMode GroupRenderMode { get; set; }
        public Visibility SearchPanelVisibility { get; set; }
        public bool ShowColumnFooters { get; set; }
        public bool ShowGroupFooters { get; set; }
        public bool ShowColumnSortIndexes { get; set; }
        public bool ShowColumnWhenGrouped { get; set; }
        public bool ShowColumnMenuButton { get; set; }
        public bool ExpandFirstLevelGroup { get; set; }
        public bool AutoSelectFirstCellInitially { get; set; }
        public bool AutoGenerateDeleteColumn { get; set; }
        public bool IsRowExpandLinkEnabled { get; set; }
        public bool CanUserEditRows { get => !IsReadOnly; set => IsReadOnly = !value; }
        public bool CanUserGroupColumns { get; set; }
        public bool CanUserReorderRows { get; set; }
        public bool CanUserFreezeColumns { get; set; }
        public bool CurrentCellInEditMode { get; set; }
        public Brush ReadOnlyCellForeground { get; set; }
        public TimeSpan IsBusyIndicatorShowDelay { get; set; }
        public DataTemplate GroupHeaderTemplate { get; set; }
        public object GroupFooter { get; set; }

        private static DependencyProperty Reg(string name, bool def) => DependencyProperty.Register(name, typeof(bool), typeof(GridViewDataControl), new PropertyMetadata(def));

        // ---- current cell ----
        /// <summary>The current cell (item and column).</summary>
        public GridViewCellInfo CurrentCellInfo
        {
            get => CurrentCell.Item == null ? null : new GridViewCellInfo(CurrentCell.Item, CurrentCell.Column as GridViewColumn);
            set { if (value != null) CurrentCell = new DataGridCellInfo(value.Item, value.Column); }
        }

        public GridViewColumn CurrentColumnInfo => CurrentColumn as GridViewColumn;

        private GridViewCell CellOf(DataGridCellInfo info)
        {
            if (info.Item == null || info.Column == null) return null;
            return info.Column.GetCellContent(info.Item)?.ParentOfType<GridViewCell>();
        }

        private void OnBaseCurrentCellChanged(object sender, EventArgs e)
        {
            var old = _currentCell;
            _currentCell = CellOf(CurrentCell);
            CurrentCellChanged?.Invoke(this, new GridViewCurrentCellChangedEventArgs(old, _currentCell));
        }

        // ---- selection ----
        private void OnBaseSelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            if (!ReferenceEquals(e.OriginalSource, this)) return;
            if (!_syncing)
            {
                _syncing = true;
                try
                {
                    foreach (var item in e.RemovedItems) SelectedItems.Remove(item);
                    foreach (var item in e.AddedItems) if (!SelectedItems.Contains(item)) SelectedItems.Add(item);
                }
                finally { _syncing = false; }
            }
            SelectionChanged?.Invoke(this, new SelectionChangeEventArgs(e.RoutedEvent, e.RemovedItems, e.AddedItems));
        }

        private void OnOwnSelectedItemsChanged(object sender, NotifyCollectionChangedEventArgs e)
        {
            if (_syncing) return;
            _syncing = true;
            try
            {
                if (base.SelectionMode == DataGridSelectionMode.Single) SelectedItem = SelectedItems.LastOrDefault();
                else
                {
                    base.SelectedItems.Clear();
                    foreach (var item in SelectedItems) base.SelectedItems.Add(item);
                }
            }
            finally { _syncing = false; }
        }

        // ---- columns ----
        private void OnOwnColumnsChanged(object sender, NotifyCollectionChangedEventArgs e)
        {
            if (e.Action == NotifyCollectionChangedAction.Reset) { base.Columns.Clear(); foreach (var c in Columns) base.Columns.Add(c); return; }
            if (e.OldItems != null) foreach (DataGridColumn c in e.OldItems) base.Columns.Remove(c);
            if (e.NewItems != null)
            {
                var i = e.NewStartingIndex;
                foreach (DataGridColumn c in e.NewItems)
                {
                    if (c is GridViewColumn gc) gc.Owner = this;
                    if (i >= 0 && i <= base.Columns.Count) base.Columns.Insert(i++, c); else base.Columns.Add(c);
                }
            }
        }

        protected override void OnAutoGeneratingColumn(DataGridAutoGeneratingColumnEventArgs e)
        {
            base.OnAutoGeneratingColumn(e);
            if (e.Cancel || e.Column is GridViewColumn) return;
            // generated columns are Telerik data columns too, so Columns(...) finds them
            e.Column = new GridViewDataColumn
            {
                Header = e.Column.Header, UniqueName = e.PropertyName, SortMemberPath = e.Column.SortMemberPath,
                DataMemberBinding = new Binding(e.PropertyName), IsReadOnly = e.Column.IsReadOnly
            };
        }

        protected override void OnColumnReordered(DataGridColumnEventArgs e)
        {
            base.OnColumnReordered(e);
            _syncing = true;
            Columns.CollectionChanged -= OnOwnColumnsChanged;
            try
            {
                var ordered = base.Columns.OrderBy(c => c.DisplayIndex).OfType<GridViewColumn>().ToList();
                Columns.Clear();
                foreach (var c in ordered) Columns.Add(c);
            }
            finally { Columns.CollectionChanged += OnOwnColumnsChanged; _syncing = false; }
        }

        internal void RaiseColumnWidthChanged(GridViewColumn column) => ColumnWidthChanged?.Invoke(this, new ColumnWidthChangedEventArgs(column));

        // ---- data ----
        protected override void OnItemsSourceChanged(IEnumerable oldValue, IEnumerable newValue)
        {
            DataLoading?.Invoke(this, new GridViewDataLoadingEventArgs());
            base.OnItemsSourceChanged(oldValue, newValue);
            ApplyDescriptors();
            Dispatcher.BeginInvoke(DispatcherPriority.Loaded, new Action(() => DataLoaded?.Invoke(this, EventArgs.Empty)));
        }

        /// <summary>Re-reads the items from the source.</summary>
        public void Rebind()
        {
            Items.Refresh();
            DataLoaded?.Invoke(this, EventArgs.Empty);
        }

        public void ExpandAllGroups() => AreGroupsExpanded = true;
        public void CollapseAllGroups() => AreGroupsExpanded = false;

        public void ScrollIndexIntoView(int index) { if (index >= 0 && index < Items.Count) ScrollIntoView(Items[index]); }
        public void BringIndexIntoView(int index) => ScrollIndexIntoView(index);

        /// <summary>Excel export: Telerik's document processing is not here.</summary>
        public void ExportToXlsx(System.IO.Stream stream, GridViewDocumentExportOptions options)
            => throw new NotSupportedException("Excel export is not available (Telerik stand-in).");

        /// <summary>Puts the group, sort and filter descriptors onto the grid's collection view.</summary>
        private void ApplyDescriptors()
        {
            var view = Items;
            using (view.DeferRefresh())
            {
                view.GroupDescriptions.Clear();
                foreach (var g in GroupDescriptors)
                {
                    var args = new GridViewGroupingEventArgs { Action = GroupingEventAction.Place, GroupDescriptor = g };
                    Grouping?.Invoke(this, args);
                    if (!args.Cancel) view.GroupDescriptions.Add(new PropertyGroupDescription(g.GroupPropertyName));
                }
                view.SortDescriptions.Clear();
                foreach (var g in GroupDescriptors.Where(x => x.SortDirection.HasValue))
                    view.SortDescriptions.Add(new SortDescription(g.GroupPropertyName, g.SortDirection.Value));
                foreach (var s in SortDescriptors.Where(x => !string.IsNullOrEmpty(x.SortPropertyName)))
                    view.SortDescriptions.Add(new SortDescription(s.SortPropertyName, s.SortDirection));
                if (view.CanFilter) view.Filter = FilterDescriptors.Count == 0 ? null : new Predicate<object>(FilterDescriptors.SatisfiesFilter);
            }
        }

        // ---- editing ----
        private void OnBaseBeginningEdit(object sender, DataGridBeginningEditEventArgs e)
        {
            var args = new GridViewBeginningEditRoutedEventArgs { Row = e.Row as GridViewRow, Cell = CellOf(new DataGridCellInfo(e.Row.Item, e.Column)) };
            BeginningEdit?.Invoke(this, args);
            if (args.Handled) e.Cancel = true;
        }

        private void OnBaseCellEditEnding(object sender, DataGridCellEditEndingEventArgs e)
        {
            var cell = CellOf(new DataGridCellInfo(e.Row.Item, e.Column));
            var old = cell?.Value;
            var action = e.EditAction == DataGridEditAction.Commit ? GridViewEditAction.Commit : GridViewEditAction.Cancel;
            Dispatcher.BeginInvoke(new Action(() => CellEditEnded?.Invoke(this, new GridViewCellEditEndedEventArgs
            {
                Cell = cell, EditAction = action, EditingElement = e.EditingElement, OldData = old, NewData = cell?.Value
            })));
        }

        private void OnBaseRowEditEnding(object sender, DataGridRowEditEndingEventArgs e)
        {
            var action = e.EditAction == DataGridEditAction.Commit ? GridViewEditAction.Commit : GridViewEditAction.Cancel;
            Dispatcher.BeginInvoke(new Action(() => RowEditEnded?.Invoke(this, new GridViewRowEditEndedEventArgs { Row = e.Row as GridViewRow, EditAction = action })));
        }

        // ---- keyboard ----
        private void OnPreviewKeyDownCommands(object sender, KeyEventArgs e)
        {
            if (KeyboardCommandProvider == null) return;
            var commands = KeyboardCommandProvider.ProvideCommandsForKey(e.Key)?.ToList();
            if (commands == null) return;
            foreach (var command in commands)
            {
                if (command is RoutedCommand routed) { if (routed.CanExecute(null, this)) routed.Execute(null, this); }
                else if (command.CanExecute(null)) command.Execute(null);
            }
            e.Handled = true;
        }

        private void MoveRow(int delta)
        {
            if (Items.Count == 0) return;
            var index = Math.Max(0, Math.Min(Items.Count - 1, (CurrentItem != null ? Items.IndexOf(CurrentItem) : -1) + delta));
            var column = CurrentColumn ?? base.Columns.FirstOrDefault(c => c.Visibility == Visibility.Visible);
            if (column != null) CurrentCell = new DataGridCellInfo(Items[index], column);
            if (SelectionUnit != DataGridSelectionUnit.Cell) SelectedItem = Items[index];
            ScrollIntoView(Items[index]);
        }

        private void MoveColumn(int delta)
        {
            var visible = base.Columns.Where(c => c.Visibility == Visibility.Visible).OrderBy(c => c.DisplayIndex).ToList();
            if (visible.Count == 0 || CurrentItem == null) return;
            var i = visible.IndexOf(CurrentColumn) + delta;
            if (i >= visible.Count) { MoveRow(1); i = 0; }
            else if (i < 0) { MoveRow(-1); i = visible.Count - 1; }
            CurrentCell = new DataGridCellInfo(CurrentItem, visible[i]);
        }
    }
}
