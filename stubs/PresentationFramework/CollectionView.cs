// Stand-in for WPF (not the real product), net48 under Mono only: the collection views of System.Windows.Data that
// list classes hold as fields (Telerik's QueryableCollectionView derives from ListCollectionView), so that code which
// holds them loads and runs: a view over a list, filtered (Filter), sorted (SortDescriptions) and grouped
// (GroupDescriptions, PropertyGroupDescription), recomputed by Refresh or at the end of DeferRefresh.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Collections.Specialized;
using System.ComponentModel;
using System.Globalization;
using System.Linq;

namespace System.Windows.Data
{
    public abstract class CollectionViewGroup : INotifyPropertyChanged
    {
        protected CollectionViewGroup(object name) { Name = name; }
        public object Name { get; }
        /// <summary>
        /// Each read wraps ProtectedItems in a new ReadOnlyObservableCollection, so two reads are
        /// never the same object; WPF hands out one wrapper made once per group.
        /// </summary>
        public ReadOnlyObservableCollection<object> Items => new ReadOnlyObservableCollection<object>(ProtectedItems);
        protected ObservableCollection<object> ProtectedItems { get; } = new ObservableCollection<object>();
        public int ItemCount => ProtectedItems.Sum(i => i is CollectionViewGroup g ? g.ItemCount : 1);
        public abstract bool IsBottomLevel { get; }
        /// <summary>
        /// Handlers are dropped and never called, even when the group's items change, whereas WPF's
        /// group raises PropertyChanged, for example for ItemCount.
        /// </summary>
        public event PropertyChangedEventHandler PropertyChanged { add { } remove { } }
    }

    internal class ViewGroup : CollectionViewGroup
    {
        internal ViewGroup(object name, IEnumerable<object> items, bool bottom) : base(name) { foreach (var i in items) ProtectedItems.Add(i); IsBottomLevel = bottom; }
        public override bool IsBottomLevel { get; }
    }

    public class PropertyGroupDescription : GroupDescription
    {
        public PropertyGroupDescription() { }
        public PropertyGroupDescription(string propertyName) { PropertyName = propertyName; }
        public string PropertyName { get; set; }
        public override object GroupNameFromItem(object item, int level, CultureInfo culture) =>
            string.IsNullOrEmpty(PropertyName) ? item : item?.GetType().GetProperty(PropertyName)?.GetValue(item);
    }

    public class CollectionView : System.Windows.Threading.DispatcherObject, ICollectionView, INotifyPropertyChanged
    {
        private readonly IEnumerable _source;
        private List<object> _view = new List<object>();
        private int _defer;
        private Predicate<object> _filter;

        /// <summary>
        /// The current position stays at -1, before the first item, after construction; WPF's
        /// ListCollectionView makes the first item current when the list is not empty.
        /// </summary>
        public CollectionView(IEnumerable collection)
        {
            _source = collection;
            if (collection is INotifyCollectionChanged ncc) ncc.CollectionChanged += (s, e) => Refresh();
            ((INotifyCollectionChanged)SortDescriptions).CollectionChanged += (s, e) => Refresh();
            GroupDescriptions.CollectionChanged += (s, e) => Refresh();
            Refresh();
        }

        public IEnumerable SourceCollection => _source;
        public CultureInfo Culture { get; set; }
        public virtual Predicate<object> Filter { get => _filter; set { _filter = value; Refresh(); } }
        public bool CanFilter => true;
        /// <summary>
        /// Both the base CollectionView and ListCollectionView sort and group here; WPF's plain
        /// CollectionView reports CanSort and CanGroup as false.
        /// </summary>
        public bool CanSort => true;
        public bool CanGroup => true;
        public virtual SortDescriptionCollection SortDescriptions { get; } = new SortDescriptionCollection();
        public virtual ObservableCollection<GroupDescription> GroupDescriptions { get; } = new ObservableCollection<GroupDescription>();
        public virtual ReadOnlyObservableCollection<object> Groups => _groups;
        private ReadOnlyObservableCollection<object> _groups;
        public bool IsEmpty => _view.Count == 0;
        public int Count => _view.Count;
        public object CurrentItem => CurrentPosition >= 0 && CurrentPosition < _view.Count ? _view[CurrentPosition] : null;
        public int CurrentPosition { get; private set; } = -1;
        public bool IsCurrentAfterLast => CurrentPosition >= _view.Count;
        public bool IsCurrentBeforeFirst => CurrentPosition < 0;

        public event NotifyCollectionChangedEventHandler CollectionChanged;
        public event EventHandler CurrentChanged;
        /// <summary>
        /// Handlers are dropped, so no listener can cancel a change of the current item, as it can
        /// in WPF.
        /// </summary>
        public event CurrentChangingEventHandler CurrentChanging { add { } remove { } }
        event PropertyChangedEventHandler INotifyPropertyChanged.PropertyChanged { add => _propertyChanged += value; remove => _propertyChanged -= value; }
        private PropertyChangedEventHandler _propertyChanged;

        public bool Contains(object item) => _view.Contains(item);
        public IDisposable DeferRefresh() { _defer++; return new Deferral(this); }

        private sealed class Deferral : IDisposable
        {
            private CollectionView _owner;
            internal Deferral(CollectionView owner) { _owner = owner; }
            public void Dispose() { if (_owner == null) return; _owner._defer--; _owner.Refresh(); _owner = null; }
        }

        public virtual void Refresh()
        {
            if (_defer > 0) return;
            IEnumerable<object> items = _source.Cast<object>();
            if (_filter != null) items = items.Where(i => _filter(i));
            IOrderedEnumerable<object> sorted = null;
            foreach (var sd in SortDescriptions)
            {
                Func<object, object> key = i => i?.GetType().GetProperty(sd.PropertyName)?.GetValue(i);
                sorted = sorted == null
                    ? (sd.Direction == ListSortDirection.Ascending ? items.OrderBy(key, Comparer<object>.Default) : items.OrderByDescending(key, Comparer<object>.Default))
                    : (sd.Direction == ListSortDirection.Ascending ? sorted.ThenBy(key, Comparer<object>.Default) : sorted.ThenByDescending(key, Comparer<object>.Default));
            }
            _view = (sorted ?? items).ToList();
            _groups = GroupDescriptions.Count == 0 ? null : new ReadOnlyObservableCollection<object>(new ObservableCollection<object>(GroupItems(_view, 0)));
            CollectionChanged?.Invoke(this, new NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction.Reset));
            _propertyChanged?.Invoke(this, new PropertyChangedEventArgs("Count"));
        }

        private IEnumerable<object> GroupItems(List<object> items, int level) =>
            items.GroupBy(i => GroupDescriptions[level].GroupNameFromItem(i, level, Culture ?? CultureInfo.CurrentCulture))
                 .Select(g => (object)new ViewGroup(g.Key, level + 1 < GroupDescriptions.Count ? GroupItems(g.ToList(), level + 1) : g, level + 1 >= GroupDescriptions.Count));

        public IEnumerator GetEnumerator() => _view.GetEnumerator();

        private bool MoveTo(int position)
        {
            CurrentPosition = position;
            CurrentChanged?.Invoke(this, EventArgs.Empty);
            return CurrentItem != null;
        }
        public bool MoveCurrentTo(object item) => MoveTo(_view.IndexOf(item));
        public bool MoveCurrentToFirst() => MoveTo(_view.Count > 0 ? 0 : -1);
        public bool MoveCurrentToLast() => MoveTo(_view.Count - 1);
        public bool MoveCurrentToNext() => MoveTo(Math.Min(CurrentPosition + 1, _view.Count));
        public bool MoveCurrentToPrevious() => MoveTo(Math.Max(CurrentPosition - 1, -1));
        /// <summary>
        /// Any position is taken, even one beyond the range, whereas WPF throws
        /// ArgumentOutOfRangeException for a position below -1 or above Count.
        /// </summary>
        public bool MoveCurrentToPosition(int position) => MoveTo(position);
    }

    public class ListCollectionView : CollectionView
    {
        public ListCollectionView(IList list) : base(list) { }
    }
}
