// Stand-in for the commercial Syncfusion WPF library (SfDataGrid, namespace Syncfusion.UI.Xaml.Grid, and the image editor):
// plain WPF code on the WPF DataGrid, called members only.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Collections.Specialized;
using System.ComponentModel;
using System.IO;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;
using System.Windows.Input;
using System.Windows.Media;
using System.Windows.Media.Imaging;
using Syncfusion.UI.Xaml.ScrollAxis;

namespace Syncfusion.UI.Xaml.ScrollAxis
{
    /// <summary>Row and column of a cell (row index counts the header row, as in the grid).</summary>
    public struct RowColumnIndex
    {
        public RowColumnIndex(int rowIndex, int columnIndex) { RowIndex = rowIndex; ColumnIndex = columnIndex; }
        public int RowIndex { get; set; }
        public int ColumnIndex { get; set; }
        public static RowColumnIndex Empty => new RowColumnIndex(-1, -1);
        public bool IsEmpty => RowIndex < 0 || ColumnIndex < 0;
    }
}

namespace Syncfusion.UI.Xaml.Grid
{
    public enum GridColumnSizer { None, Auto, Star, SizeToCells, SizeToHeader, AutoLastColumnFill, AutoWithLastColumnFill }
    public enum GridSelectionMode { None, Single, Multiple, Extended }

    /// <summary>Column bound to MappingName; HeaderText is its header; IsHidden hides it.</summary>
    public class GridColumn : DataGridTemplateColumn
    {
        private string _mappingName;
        public string MappingName { get => _mappingName; set { _mappingName = value; SortMemberPath = value; } }
        public string HeaderText { get => Header as string; set => Header = value; }
        public bool IsHidden { get => Visibility != Visibility.Visible; set => Visibility = value ? Visibility.Collapsed : Visibility.Visible; }
        public bool AllowEditing { get => !IsReadOnly; set => IsReadOnly = !value; }
        public string DisplayBinding { get; set; }

        protected override FrameworkElement GenerateElement(DataGridCell cell, object dataItem)
        {
            if (CellTemplate != null || MappingName == null) return base.GenerateElement(cell, dataItem);
            var text = new TextBlock();
            text.SetBinding(TextBlock.TextProperty, new Binding(MappingName) { Mode = BindingMode.OneWay });
            return text;
        }

        protected override FrameworkElement GenerateEditingElement(DataGridCell cell, object dataItem)
        {
            if (CellEditingTemplate != null || MappingName == null) return base.GenerateEditingElement(cell, dataItem);
            var box = new TextBox();
            box.SetBinding(TextBox.TextProperty, new Binding(MappingName) { Mode = BindingMode.TwoWay });
            return box;
        }
    }

    public class GridTextColumn : GridColumn { }
    public class GridNumericColumn : GridColumn { }
    public class GridDateTimeColumn : GridColumn { }
    public class GridCheckBoxColumn : GridColumn { }
    public class GridComboBoxColumn : GridColumn { public IEnumerable ItemsSource { get; set; } public string DisplayMemberPath { get; set; } public string SelectedValuePath { get; set; } }

    public class Columns : ObservableCollection<GridColumn>
    {
        public GridColumn this[string mappingName] => this.FirstOrDefault(c => c.MappingName == mappingName);
    }

    public class SortColumnDescription
    {
        public string ColumnName { get; set; }
        public ListSortDirection SortDirection { get; set; }
    }

    public class SortColumnDescriptions : ObservableCollection<SortColumnDescription> { }

    public class NodeEntry { public object Data { get; internal set; } }

    /// <summary>A row of the grid: its item and its index.</summary>
    public class GridRowInfo
    {
        internal GridRowInfo(object data, int rowIndex) { RowData = data; RowIndex = rowIndex; NodeEntry = new NodeEntry { Data = data }; }
        public object RowData { get; }
        public int RowIndex { get; }
        public NodeEntry NodeEntry { get; }
    }

    public class GridCellInfo
    {
        internal GridCellInfo(object rowData, GridColumn column) { RowData = rowData; Column = column; }
        public object RowData { get; }
        public GridColumn Column { get; }
    }

    public class GridSelectionChangedEventArgs : EventArgs
    {
        public IList<object> AddedItems { get; internal set; }
        public IList<object> RemovedItems { get; internal set; }
    }

    public class GridSortColumnsChangedEventArgs : EventArgs
    {
        public NotifyCollectionChangedAction Action { get; internal set; }
        public IList<SortColumnDescription> AddedItems { get; internal set; }
        public IList<SortColumnDescription> RemovedItems { get; internal set; }
    }

    public class ResizingColumnsEventArgs : EventArgs
    {
        public int ColumnIndex { get; internal set; }
        public double Width { get; internal set; }
        public bool Cancel { get; set; }
    }

    public class GridCellTappedEventArgs : EventArgs
    {
        public RowColumnIndex RowColumnIndex { get; internal set; }
        public GridColumn Column { get; internal set; }
        public object Record { get; internal set; }
    }

    public class CurrentCellActivatedEventArgs : EventArgs
    {
        public RowColumnIndex PreviousRowColumnIndex { get; internal set; }
        public RowColumnIndex CurrentRowColumnIndex { get; internal set; }
    }

    /// <summary>Column widths of the grid.</summary>
    public class GridColumnSizerHelper
    {
        private readonly SfDataGrid _grid;
        internal GridColumnSizerHelper(SfDataGrid grid) { _grid = grid; }
        /// <summary>Lets every column size itself again from its cells.</summary>
        public void ResetAutoCalculationforAllColumns() { foreach (var c in _grid.Columns) c.Width = DataGridLength.Auto; }
    }

    /// <summary>Keyboard handling of the grid's selection (derived controllers change keys).</summary>
    public class GridSelectionController
    {
        public GridSelectionController(SfDataGrid dataGrid) { DataGrid = dataGrid; }
        protected SfDataGrid DataGrid { get; }
        protected internal virtual void ProcessKeyDown(KeyEventArgs args) { }
    }

    /// <summary>Row indices of the grid: row 0 is the header row.</summary>
    public static class GridIndexResolver
    {
        public static int ResolveToRowIndex(SfDataGrid grid, object rowData) { var i = grid.Items.IndexOf(rowData); return i < 0 ? -1 : i + 1; }
        public static int ResolveToRecordIndex(SfDataGrid grid, int rowIndex) => rowIndex - 1;
        public static int ResolveToRowIndex(SfDataGrid grid, int recordIndex) => recordIndex + 1;
    }

    /// <summary>Data grid on the WPF DataGrid with the Syncfusion names (columns by MappingName, sort descriptions, events).</summary>
    public class SfDataGrid : DataGrid
    {
        private bool _sync;
        private RowColumnIndex _current = RowColumnIndex.Empty;

        public SfDataGrid()
        {
            Columns.CollectionChanged += (s, e) =>
            {
                if (e.Action == NotifyCollectionChangedAction.Reset) { base.Columns.Clear(); foreach (var c in Columns) base.Columns.Add(c); return; }
                if (e.OldItems != null) foreach (DataGridColumn c in e.OldItems) base.Columns.Remove(c);
                if (e.NewItems != null)
                    foreach (GridColumn c in e.NewItems)
                    {
                        base.Columns.Add(c);
                        DependencyPropertyDescriptor.FromProperty(DataGridColumn.WidthProperty, typeof(DataGridColumn))
                            .AddValueChanged(c, (o, a) => RaiseResizing(c, c.Width.DisplayValue));
                    }
            };
            SortColumnDescriptions.CollectionChanged += (s, e) =>
            {
                if (_sync) return;
                Items.SortDescriptions.Clear();
                foreach (var d in SortColumnDescriptions) Items.SortDescriptions.Add(new SortDescription(d.ColumnName, d.SortDirection));
            };
            Sorting += (s, e) => Dispatcher.BeginInvoke(new Action(() =>
            {
                _sync = true;
                SortColumnDescriptions.Clear();
                foreach (var d in Items.SortDescriptions) SortColumnDescriptions.Add(new SortColumnDescription { ColumnName = d.PropertyName, SortDirection = d.Direction });
                _sync = false;
                SortColumnsChanged?.Invoke(this, new GridSortColumnsChangedEventArgs { Action = NotifyCollectionChangedAction.Reset, AddedItems = SortColumnDescriptions.ToList(), RemovedItems = new List<SortColumnDescription>() });
            }));
            base.SelectionChanged += (s, e) =>
            {
                if (!ReferenceEquals(e.OriginalSource, this)) return;
                var sel = SelectedItems;
                if (sel != null && !_sync) { foreach (var i in e.RemovedItems) sel.Remove(i); foreach (var i in e.AddedItems) if (!sel.Contains(i)) sel.Add(i); }
                SelectionChanged?.Invoke(this, new GridSelectionChangedEventArgs
                {
                    AddedItems = e.AddedItems.Cast<object>().Select(i => (object)new GridRowInfo(i, Items.IndexOf(i) + 1)).ToList(),
                    RemovedItems = e.RemovedItems.Cast<object>().Select(i => (object)new GridRowInfo(i, Items.IndexOf(i) + 1)).ToList()
                });
            };
            base.CurrentCellChanged += (s, e) =>
            {
                var prev = _current;
                _current = CurrentCell.Item == null ? RowColumnIndex.Empty : new RowColumnIndex(Items.IndexOf(CurrentCell.Item) + 1, base.Columns.IndexOf(CurrentCell.Column));
                CurrentCellActivated?.Invoke(this, new CurrentCellActivatedEventArgs { PreviousRowColumnIndex = prev, CurrentRowColumnIndex = _current });
            };
            PreviewMouseLeftButtonUp += (s, e) =>
            {
                if (CurrentCell.Item == null) return;
                CellTapped?.Invoke(this, new GridCellTappedEventArgs { RowColumnIndex = _current, Column = CurrentCell.Column as GridColumn, Record = CurrentCell.Item });
            };
            PreviewKeyDown += (s, e) => SelectionController?.ProcessKeyDown(e);
            GridColumnSizer = new GridColumnSizerHelper(this);
        }

        public new Columns Columns { get; } = new Columns();
        public SortColumnDescriptions SortColumnDescriptions { get; } = new SortColumnDescriptions();
        public GridSelectionController SelectionController { get; set; }
        public GridColumnSizerHelper GridColumnSizer { get; }

        public static readonly DependencyProperty SelectedItemsProperty = DependencyProperty.Register(nameof(SelectedItems), typeof(ObservableCollection<object>), typeof(SfDataGrid),
            new FrameworkPropertyMetadata(new ObservableCollection<object>(), FrameworkPropertyMetadataOptions.BindsTwoWayByDefault));
        /// <summary>The selected items (the grid's selection is copied into it).</summary>
        public new ObservableCollection<object> SelectedItems { get => (ObservableCollection<object>)GetValue(SelectedItemsProperty); set => SetValue(SelectedItemsProperty, value); }

        public static readonly new DependencyProperty SelectionModeProperty = DependencyProperty.Register(nameof(SelectionMode), typeof(GridSelectionMode), typeof(SfDataGrid),
            new PropertyMetadata(GridSelectionMode.Single, (d, e) => ((DataGrid)d).SelectionMode = (GridSelectionMode)e.NewValue == GridSelectionMode.Single ? DataGridSelectionMode.Single : DataGridSelectionMode.Extended));
        public new GridSelectionMode SelectionMode { get => (GridSelectionMode)GetValue(SelectionModeProperty); set => SetValue(SelectionModeProperty, value); }

        public GridColumnSizer ColumnSizer
        {
            get => ColumnWidth.IsStar ? Syncfusion.UI.Xaml.Grid.GridColumnSizer.Star : Syncfusion.UI.Xaml.Grid.GridColumnSizer.Auto;
            set => ColumnWidth = value == Syncfusion.UI.Xaml.Grid.GridColumnSizer.Star ? new DataGridLength(1, DataGridLengthUnitType.Star) : DataGridLength.Auto;
        }

        public bool AllowEditing { get => !IsReadOnly; set => IsReadOnly = !value; }
        public bool AllowSorting { get => CanUserSortColumns; set => CanUserSortColumns = value; }
        public bool AllowResizingColumns { get => CanUserResizeColumns; set => CanUserResizeColumns = value; }

        public GridCellInfo CurrentCellInfo => CurrentCell.Item == null ? null : new GridCellInfo(CurrentCell.Item, CurrentCell.Column as GridColumn);

        /// <summary>Makes the cell at (row, column) current; row 0 is the header row.</summary>
        public void MoveCurrentCell(RowColumnIndex index, bool scrollIntoView = true)
        {
            var record = GridIndexResolver.ResolveToRecordIndex(this, index.RowIndex);
            if (record < 0 || record >= Items.Count || index.ColumnIndex < 0 || index.ColumnIndex >= base.Columns.Count) return;
            CurrentCell = new DataGridCellInfo(Items[record], base.Columns[index.ColumnIndex]);
            if (scrollIntoView) ScrollIntoView(Items[record], base.Columns[index.ColumnIndex]);
        }

        public new event EventHandler<GridSelectionChangedEventArgs> SelectionChanged;
        public event EventHandler<GridSortColumnsChangedEventArgs> SortColumnsChanged;
        public event EventHandler<ResizingColumnsEventArgs> ResizingColumns;
        public event EventHandler<GridCellTappedEventArgs> CellTapped;
        public event EventHandler<CurrentCellActivatedEventArgs> CurrentCellActivated;

        internal void RaiseResizing(GridColumn column, double width) => ResizingColumns?.Invoke(this, new ResizingColumnsEventArgs { ColumnIndex = Columns.IndexOf(column), Width = width });
    }
}

namespace Syncfusion.UI.Xaml.Grid.Cells
{
    /// <summary>Combo box cell renderer (the edit element loaded hook).</summary>
    public class GridCellComboBoxRenderer
    {
        protected virtual void OnEditElementLoaded(object sender, System.Windows.RoutedEventArgs e) { }
    }
}

namespace Syncfusion.UI.Xaml.ImageEditor
{
    public class ImageSavedEventArgs : EventArgs
    {
        public string Location { get; internal set; }
    }

    /// <summary>Image viewer/editor on a WPF Image: shows ImageSource and saves it to a file (encoder by the file extension).</summary>
    public class SfImageEditor : ContentControl
    {
        private readonly Image _image = new Image { Stretch = Stretch.Uniform };

        public SfImageEditor() { Content = _image; }

        public static readonly DependencyProperty ImageSourceProperty = DependencyProperty.Register(nameof(ImageSource), typeof(ImageSource), typeof(SfImageEditor),
            new PropertyMetadata(null, (d, e) => ((SfImageEditor)d)._image.Source = (ImageSource)e.NewValue));
        public ImageSource ImageSource { get => (ImageSource)GetValue(ImageSourceProperty); set => SetValue(ImageSourceProperty, value); }

        public bool IsImageEdited { get; protected set; }

        public event EventHandler<ImageSavedEventArgs> ImageSaved;

        /// <summary>Writes the image to <paramref name="filePath"/> (format from fileType or the extension).</summary>
        public void Save(string fileType, Size size, string filePath)
        {
            if (!(ImageSource is BitmapSource bitmap) || string.IsNullOrEmpty(filePath)) return;
            var ext = (fileType ?? Path.GetExtension(filePath)).TrimStart('.').ToLowerInvariant();
            BitmapEncoder encoder = ext == "png" ? new PngBitmapEncoder() : ext == "bmp" ? (BitmapEncoder)new BmpBitmapEncoder()
                : ext == "gif" ? new GifBitmapEncoder() : ext == "tif" || ext == "tiff" ? new TiffBitmapEncoder() : new JpegBitmapEncoder();
            encoder.Frames.Add(BitmapFrame.Create(bitmap));
            using (var fs = File.Create(filePath)) encoder.Save(fs);
            IsImageEdited = false;
            ImageSaved?.Invoke(this, new ImageSavedEventArgs { Location = filePath });
        }
    }
}
