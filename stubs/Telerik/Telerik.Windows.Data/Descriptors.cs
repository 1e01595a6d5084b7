// Stand-in for the commercial Telerik UI for WPF library (assembly Telerik.Windows.Data): plain WPF/.NET code, called members only.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Globalization;
using System.Linq;
using System.Linq.Expressions;
using System.Windows;
using Expression = System.Linq.Expressions.Expression;

namespace Telerik.Windows.Data
{
    /// <summary>Reads a dotted property path ("Kunde.Name") from an item.</summary>
    public static class MemberPath
    {
        public static object GetValue(object item, string path)
        {
            if (item == null || string.IsNullOrEmpty(path)) return item;
            foreach (var part in path.Split('.'))
            {
                if (item == null) return null;
                if (item is System.Data.DataRowView row && row.Row.Table.Columns.Contains(part)) { item = row[part]; continue; }
                var prop = TypeDescriptor.GetProperties(item).Find(part, true);
                item = prop?.GetValue(item);
            }
            return item is DBNull ? null : item;
        }
    }

    public interface ISortDescriptor
    {
        ListSortDirection SortDirection { get; set; }
        /// <summary>Property path that the items are sorted by.</summary>
        string SortPropertyName { get; }
    }

    /// <summary>Sorts by the property path <see cref="Member"/>.</summary>
    public class SortDescriptor : DependencyObject, ISortDescriptor
    {
        public string Member { get; set; }
        public ListSortDirection SortDirection { get; set; }
        public string SortPropertyName => Member;
    }

    public interface IGroupDescriptor
    {
        ListSortDirection? SortDirection { get; set; }
        /// <summary>Property path that the items are grouped by.</summary>
        string GroupPropertyName { get; }
    }

    /// <summary>Base of the group descriptors of a grid or collection view.</summary>
    public abstract class GroupDescriptorBase : DependencyObject, IGroupDescriptor
    {
        public ListSortDirection? SortDirection { get; set; }
        public object DisplayContent { get; set; }
        public abstract string GroupPropertyName { get; }
    }

    /// <summary>Groups by the property path <see cref="Member"/>.</summary>
    public class GroupDescriptor : GroupDescriptorBase
    {
        public string Member { get; set; }
        public Type MemberType { get; set; }
        public override string GroupPropertyName => Member;
    }

    public interface IFilterDescriptor
    {
        bool SatisfiesFilter(object item);
    }

    public enum FilterOperator
    {
        IsLessThan, IsLessThanOrEqualTo, IsEqualTo, IsNotEqualTo, IsGreaterThanOrEqualTo, IsGreaterThan,
        StartsWith, EndsWith, Contains, DoesNotContain, IsContainedIn, IsNotContainedIn, IsNull, IsNotNull, IsEmpty, IsNotEmpty
    }

    public enum FilterCompositionLogicalOperator { And, Or }

    /// <summary>Keeps the items whose <see cref="Member"/> compares to <see cref="Value"/> by <see cref="Operator"/>.</summary>
    public class FilterDescriptor : IFilterDescriptor, INotifyPropertyChanged
    {
        public FilterDescriptor() { }
        public FilterDescriptor(string member, FilterOperator filterOperator, object filterValue) : this(member, filterOperator, filterValue, false) { }
        public FilterDescriptor(string member, FilterOperator filterOperator, object filterValue, bool isCaseSensitive)
        {
            Member = member; Operator = filterOperator; Value = filterValue; IsCaseSensitive = isCaseSensitive;
        }

        /// <summary>
        /// None of these setters raises PropertyChanged, and OnPropertyChanged is never called in
        /// this stub. The Telerik descriptor notifies on each change, so a bound grid refilters;
        /// here a view that holds this descriptor does not learn of a changed Member, Operator,
        /// Value or IsCaseSensitive.
        /// </summary>
        public string Member { get; set; }
        public FilterOperator Operator { get; set; }
        public object Value { get; set; }
        public bool IsCaseSensitive { get; set; }
        public event PropertyChangedEventHandler PropertyChanged;

        public virtual bool SatisfiesFilter(object item)
        {
            var v = MemberPath.GetValue(item, Member);
            var cmp = IsCaseSensitive ? StringComparison.Ordinal : StringComparison.OrdinalIgnoreCase;
            string s = v?.ToString() ?? "", f = Value?.ToString() ?? "";
            switch (Operator)
            {
                case FilterOperator.IsNull: return v == null;
                case FilterOperator.IsNotNull: return v != null;
                case FilterOperator.IsEmpty: return s.Length == 0;
                case FilterOperator.IsNotEmpty: return s.Length > 0;
                case FilterOperator.StartsWith: return s.StartsWith(f, cmp);
                case FilterOperator.EndsWith: return s.EndsWith(f, cmp);
                case FilterOperator.Contains: return s.IndexOf(f, cmp) >= 0;
                case FilterOperator.DoesNotContain: return s.IndexOf(f, cmp) < 0;
                case FilterOperator.IsContainedIn: return f.IndexOf(s, cmp) >= 0;
                case FilterOperator.IsNotContainedIn: return f.IndexOf(s, cmp) < 0;
            }
            var c = Compare(v, Value);
            switch (Operator)
            {
                case FilterOperator.IsEqualTo: return c == 0;
                case FilterOperator.IsNotEqualTo: return c != 0;
                case FilterOperator.IsLessThan: return c < 0;
                case FilterOperator.IsLessThanOrEqualTo: return c <= 0;
                case FilterOperator.IsGreaterThan: return c > 0;
                default: return c >= 0;
            }
        }

        private int Compare(object a, object b)
        {
            if (a == null || b == null) return a == null ? (b == null ? 0 : -1) : 1;
            if (a is string || b is string) return string.Compare(a.ToString(), b.ToString(), !IsCaseSensitive, CultureInfo.CurrentCulture);
            try { return Comparer.Default.Compare(a, Convert.ChangeType(b, a.GetType(), CultureInfo.InvariantCulture)); }
            catch (Exception) { return string.Compare(a.ToString(), b.ToString(), StringComparison.Ordinal); }
        }

        protected void OnPropertyChanged(string name) => PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(name));
    }

    /// <summary>Keeps the items of type T that satisfy <see cref="FilteringExpression"/>.</summary>
    public class FilterDescriptor<T> : IFilterDescriptor, INotifyPropertyChanged
    {
        private Expression<Func<T, bool>> _expression;
        private Func<T, bool> _compiled;

        public Expression<Func<T, bool>> FilteringExpression
        {
            get => _expression;
            set { _expression = value; _compiled = value?.Compile(); PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(nameof(FilteringExpression))); }
        }

        public event PropertyChangedEventHandler PropertyChanged;

        public bool SatisfiesFilter(object item) => _compiled == null || (item is T t && _compiled(t));
    }

    /// <summary>All (And) or any (Or) of its descriptors.</summary>
    public class CompositeFilterDescriptor : IFilterDescriptor
    {
        public FilterCompositionLogicalOperator LogicalOperator { get; set; }
        public FilterDescriptorCollection FilterDescriptors { get; } = new FilterDescriptorCollection();

        public bool SatisfiesFilter(object item)
        {
            if (FilterDescriptors.Count == 0) return true;
            return LogicalOperator == FilterCompositionLogicalOperator.And
                ? FilterDescriptors.All(f => f.SatisfiesFilter(item))
                : FilterDescriptors.Any(f => f.SatisfiesFilter(item));
        }

        /// <summary>The condition of all (And) or any (Or) descriptors on <paramref name="instance"/> (the item).</summary>
        public Expression CreateFilterExpression(Expression instance)
        {
            Expression result = null;
            foreach (var f in FilterDescriptors)
            {
                var part = f is FilterDescriptorBase b ? b.CreateFilterExpression(instance)
                    : Expression.Call(Expression.Constant(f), typeof(IFilterDescriptor).GetMethod(nameof(IFilterDescriptor.SatisfiesFilter)), Expression.Convert(instance, typeof(object)));
                result = result == null ? part : LogicalOperator == FilterCompositionLogicalOperator.And ? Expression.AndAlso(result, part) : Expression.OrElse(result, part);
            }
            return result ?? Expression.Constant(true);
        }
    }

    public class FilterDescriptorCollection : ObservableCollection<IFilterDescriptor>
    {
        public FilterCompositionLogicalOperator LogicalOperator { get; set; }

        public bool SatisfiesFilter(object item) => Count == 0 || (LogicalOperator == FilterCompositionLogicalOperator.And
            ? this.All(f => f.SatisfiesFilter(item)) : this.Any(f => f.SatisfiesFilter(item)));

        public void AddRange(IEnumerable<IFilterDescriptor> items) { foreach (var i in items) Add(i); }
    }

    public class SortDescriptorCollection : ObservableCollection<ISortDescriptor> { }

    public class GroupDescriptorCollection : ObservableCollection<IGroupDescriptor> { }

    /// <summary>Aggregate over one field of the items (sum, count…), shown in group and column footers.</summary>
    public abstract class AggregateFunction : DependencyObject
    {
        public string Caption { get; set; }
        public string SourceField { get; set; }
        public string ResultFormatString { get; set; }
        public string FunctionName { get; set; }
        public DataTemplate ResultTemplate { get; set; }
        public abstract object Calculate(IEnumerable items);

        protected IEnumerable<double> Values(IEnumerable items)
            => items.Cast<object>().Select(i => MemberPath.GetValue(i, SourceField)).Where(v => v != null)
                .Select(v => Convert.ToDouble(v, CultureInfo.CurrentCulture));
    }

    public class SumFunction : AggregateFunction { public override object Calculate(IEnumerable items) => Values(items).Sum(); }
    public class CountFunction : AggregateFunction { public override object Calculate(IEnumerable items) => items.Cast<object>().Count(); }
    public class AverageFunction : AggregateFunction { public override object Calculate(IEnumerable items) { var v = Values(items).ToList(); return v.Count == 0 ? 0 : v.Average(); } }
    public class MinFunction : AggregateFunction { public override object Calculate(IEnumerable items) { var v = Values(items).ToList(); return v.Count == 0 ? (object)null : v.Min(); } }
    public class MaxFunction : AggregateFunction { public override object Calculate(IEnumerable items) { var v = Values(items).ToList(); return v.Count == 0 ? (object)null : v.Max(); } }
    public class AggregateFunctionCollection : ObservableCollection<AggregateFunction> { }
}

namespace Telerik.Windows.Data
{
    /// <summary>Base of filters that build a LINQ expression over the item (compiled once per item type).</summary>
    public abstract class FilterDescriptorBase : IFilterDescriptor, INotifyPropertyChanged
    {
        private readonly Dictionary<Type, Func<object, bool>> _compiled = new Dictionary<Type, Func<object, bool>>();

        public event PropertyChangedEventHandler PropertyChanged;

        protected virtual void OnPropertyChanged(string propertyName)
        {
            _compiled.Clear();
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(propertyName));
        }

        /// <summary>The condition on <paramref name="parameterExpression"/> (the item).</summary>
        protected abstract Expression CreateFilterExpression(ParameterExpression parameterExpression);

        public Expression CreateFilterExpression(Expression instance)
        {
            var p = instance as ParameterExpression ?? Expression.Parameter(instance.Type, "item");
            return CreateFilterExpression(p);
        }

        public bool SatisfiesFilter(object item)
        {
            if (item == null) return false;
            var type = item.GetType();
            if (!_compiled.TryGetValue(type, out var test))
            {
                var obj = Expression.Parameter(typeof(object), "o");
                var typed = Expression.Parameter(type, "item");
                var body = CreateFilterExpression(typed);
                var lambda = Expression.Lambda<Func<object, bool>>(Expression.Block(new[] { typed },
                    Expression.Assign(typed, Expression.Convert(obj, type)), body), obj);
                _compiled[type] = test = lambda.Compile();
            }
            return test(item);
        }
    }
}
