// Stand-in for the commercial Telerik UI for WPF library (assembly Telerik.Windows.Data): plain WPF/.NET code, called members only.
using System.Collections;
using System.Collections.Specialized;
using System.ComponentModel;
using System.Linq;
using System.Windows.Data;

namespace Telerik.Windows.Data
{
    /// <summary>The items shown by a data control (a page of a pager).</summary>
    public class DataItemCollection : System.Collections.ObjectModel.ObservableCollection<object> { }

    /// <summary>Result of an aggregate function.</summary>
    public class AggregateResult
    {
        public object Value { get; set; }
        public object FormattedValue { get; set; }
    }

    /// <summary>A group of a view, with the group that holds it (null at the top level).</summary>
    public interface IGroup
    {
        IGroup ParentGroup { get; }
    }

    /// <summary>A group of a collection view: its key and its items (or subgroups).</summary>
    public class QueryableCollectionViewGroup : IGroup
    {
        private readonly CollectionViewGroup _group;
        internal QueryableCollectionViewGroup(CollectionViewGroup group, IGroup parent = null) { _group = group; ParentGroup = parent; }
        public IGroup ParentGroup { get; }
        /// <summary>Results of the aggregate functions of this group (this view computes none: an empty list).</summary>
        public System.Collections.Generic.IList<AggregateResult> AggregateResults { get; } = new System.Collections.Generic.List<AggregateResult>();
        public object Key => _group.Name;
        public object Name => _group.Name;
        public int ItemCount => _group.ItemCount;
        public bool HasSubgroups => !_group.IsBottomLevel;
        public System.Collections.Generic.IList<object> Items
            => _group.Items.Select(i => i is CollectionViewGroup g ? new QueryableCollectionViewGroup(g, this) : i).ToList();
        public System.Collections.Generic.IList<QueryableCollectionViewGroup> Subgroups => Items.OfType<QueryableCollectionViewGroup>().ToList();
        public override string ToString() => Key?.ToString();
    }

    /// <summary>Collection view over a list, filtered, sorted and grouped by Telerik descriptors (on a WPF ListCollectionView).</summary>
    public class QueryableCollectionView : ListCollectionView
    {
        public QueryableCollectionView(IEnumerable source) : base(source as IList ?? source.Cast<object>().ToList())
        {
            FilterDescriptors.CollectionChanged += (s, e) => ApplyFilter();
            SortDescriptors.CollectionChanged += (s, e) => ApplySort();
            GroupDescriptors.CollectionChanged += (s, e) => ApplyGroups();
        }

        public FilterDescriptorCollection FilterDescriptors { get; } = new FilterDescriptorCollection();
        public SortDescriptorCollection SortDescriptors { get; } = new SortDescriptorCollection();
        public GroupDescriptorCollection GroupDescriptors { get; } = new GroupDescriptorCollection();

        public new event PropertyChangedEventHandler PropertyChanged
        {
            add => ((INotifyPropertyChanged)this).PropertyChanged += value;
            remove => ((INotifyPropertyChanged)this).PropertyChanged -= value;
        }

        /// <summary>The top-level groups (null while the view is not grouped).</summary>
        public new System.Collections.ObjectModel.ReadOnlyCollection<object> Groups
            => base.Groups == null ? null : base.Groups.OfType<CollectionViewGroup>().Select(g => (object)new QueryableCollectionViewGroup(g)).ToList().AsReadOnly();

        public int TotalItemCount => SourceCollection.Cast<object>().Count();
        public int PageSize { get; set; }

        private void ApplyFilter()
        {
            Filter = FilterDescriptors.Count == 0 ? null : new System.Predicate<object>(FilterDescriptors.SatisfiesFilter);
        }

        private void ApplySort()
        {
            using (DeferRefresh())
            {
                SortDescriptions.Clear();
                foreach (var s in SortDescriptors) SortDescriptions.Add(new SortDescription(s.SortPropertyName, s.SortDirection));
            }
        }

        private void ApplyGroups()
        {
            using (DeferRefresh())
            {
                GroupDescriptions.Clear();
                foreach (var g in GroupDescriptors) GroupDescriptions.Add(new PropertyGroupDescription(g.GroupPropertyName));
            }
        }
    }
}
