// Stand-in for the commercial Telerik UI for WPF library (assembly Telerik.Windows.Controls.GridView): plain WPF/.NET code, called members only.
using System.Collections.ObjectModel;
using System.Collections.Specialized;
using System.ComponentModel;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;
using Telerik.Windows.Data;

namespace Telerik.Windows.Controls
{
    /// <summary>Telerik data grid: a plain WPF <see cref="DataGrid"/> with the Telerik names for its settings.</summary>
    public class RadGridView : DataGrid
    {
        private bool _syncingSelection;

        public RadGridView()
        {
            SelectedItems = new ObservableCollection<object>();
            SelectedItems.CollectionChanged += OnOwnSelectedItemsChanged;
            GroupDescriptors = new ObservableCollection<GroupDescriptorBase>();
            GroupDescriptors.CollectionChanged += (s, e) => ApplyGroupAndSort();
            SortDescriptors = new ObservableCollection<SortDescriptor>();
            SortDescriptors.CollectionChanged += (s, e) => ApplyGroupAndSort();
            base.SelectionChanged += OnBaseSelectionChanged;
        }

        /// <summary>Selection change with Telerik's event arguments.</summary>
        public new event SelectionChangeEventHandler SelectionChanged;

        /// <summary>The selected items (kept in step with the grid's own selection both ways).</summary>
        public new ObservableCollection<object> SelectedItems { get; }

        public ObservableCollection<GroupDescriptorBase> GroupDescriptors { get; }
        public ObservableCollection<SortDescriptor> SortDescriptors { get; }

        public static readonly DependencyProperty ShowGroupPanelProperty =
            DependencyProperty.Register(nameof(ShowGroupPanel), typeof(bool), typeof(RadGridView), new PropertyMetadata(true));
        public bool ShowGroupPanel
        {
            get => (bool)GetValue(ShowGroupPanelProperty);
            set => SetValue(ShowGroupPanelProperty, value);
        }

        public static readonly DependencyProperty RowIndicatorVisibilityProperty =
            DependencyProperty.Register(nameof(RowIndicatorVisibility), typeof(Visibility), typeof(RadGridView),
                new PropertyMetadata(Visibility.Visible, (d, e) => ((RadGridView)d).HeadersVisibility =
                    (Visibility)e.NewValue == Visibility.Visible ? DataGridHeadersVisibility.All : DataGridHeadersVisibility.Column));
        /// <summary>Row indicator = the row header column of the DataGrid.</summary>
        public Visibility RowIndicatorVisibility
        {
            get => (Visibility)GetValue(RowIndicatorVisibilityProperty);
            set => SetValue(RowIndicatorVisibilityProperty, value);
        }

        public static readonly new DependencyProperty SelectionModeProperty =
            DependencyProperty.Register(nameof(SelectionMode), typeof(SelectionMode), typeof(RadGridView),
                new PropertyMetadata(SelectionMode.Single, (d, e) => ((DataGrid)d).SelectionMode =
                    (SelectionMode)e.NewValue == SelectionMode.Single ? DataGridSelectionMode.Single : DataGridSelectionMode.Extended));
        /// <summary>Telerik's selection mode (Single / Multiple / Extended) on the DataGrid's Single / Extended.</summary>
        public new SelectionMode SelectionMode
        {
            get => (SelectionMode)GetValue(SelectionModeProperty);
            set => SetValue(SelectionModeProperty, value);
        }

        private void OnBaseSelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            if (!ReferenceEquals(e.OriginalSource, this)) return;
            _syncingSelection = true;
            try
            {
                foreach (var item in e.RemovedItems) SelectedItems.Remove(item);
                foreach (var item in e.AddedItems) if (!SelectedItems.Contains(item)) SelectedItems.Add(item);
            }
            finally { _syncingSelection = false; }
            SelectionChanged?.Invoke(this, new SelectionChangeEventArgs(e.RoutedEvent, e.RemovedItems, e.AddedItems));
        }

        private void OnOwnSelectedItemsChanged(object sender, NotifyCollectionChangedEventArgs e)
        {
            if (_syncingSelection) return;
            _syncingSelection = true;
            try
            {
                if (base.SelectionMode == DataGridSelectionMode.Single)
                    SelectedItem = SelectedItems.LastOrDefault();
                else
                {
                    base.SelectedItems.Clear();
                    foreach (var item in SelectedItems) base.SelectedItems.Add(item);
                }
            }
            finally { _syncingSelection = false; }
        }

        protected override void OnItemsSourceChanged(System.Collections.IEnumerable oldValue, System.Collections.IEnumerable newValue)
        {
            base.OnItemsSourceChanged(oldValue, newValue);
            ApplyGroupAndSort();
        }

        /// <summary>Puts the group and sort descriptors onto the grid's collection view.</summary>
        private void ApplyGroupAndSort()
        {
            var view = Items;
            view.GroupDescriptions.Clear();
            foreach (var g in GroupDescriptors)
                view.GroupDescriptions.Add(new PropertyGroupDescription(g.GroupPropertyName));
            view.SortDescriptions.Clear();
            foreach (var g in GroupDescriptors.Where(x => x.SortDirection.HasValue))
                view.SortDescriptions.Add(new SortDescription(g.GroupPropertyName, g.SortDirection.Value));
            foreach (var s in SortDescriptors)
                view.SortDescriptions.Add(new SortDescription(s.Member, s.SortDirection));
        }
    }
}
