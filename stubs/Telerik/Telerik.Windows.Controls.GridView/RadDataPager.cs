// Stand-in for the commercial Telerik UI for WPF library (assembly Telerik.Windows.Controls.GridView; the data pager): plain WPF/.NET code, called members only.
using System;
using System.Collections;
using System.Collections.ObjectModel;
using System.Linq;
using System.Windows;
using System.Windows.Controls;

namespace Telerik.Windows.Controls
{
    [Flags]
    public enum PagerDisplayModes { None = 0, First = 1, Last = 2, Previous = 4, Next = 8, Numeric = 16, Text = 32, FirstLastPreviousNext = 15, FirstLastPreviousNextNumeric = 31, All = 63 }
    public enum AutoEllipsisModes { None, First, Last, Both }

    public class PageIndexChangedEventArgs : EventArgs
    {
        public PageIndexChangedEventArgs(int oldPageIndex, int newPageIndex) { OldPageIndex = oldPageIndex; NewPageIndex = newPageIndex; }
        public int OldPageIndex { get; }
        public int NewPageIndex { get; }
    }

    /// <summary>Pages <see cref="Source"/>: <see cref="PagedSource"/> holds the items of page <see cref="PageIndex"/>; buttons move between pages.</summary>
    public class RadDataPager : Control
    {
        private readonly StackPanel _buttons = new StackPanel { Orientation = Orientation.Horizontal };

        public RadDataPager()
        {
            Template = new ControlTemplate(typeof(RadDataPager)) { VisualTree = new FrameworkElementFactory(typeof(ContentPresenter)) };
            Loaded += (s, e) => { var cp = this.FindChildByType<ContentPresenter>(); if (cp != null) cp.Content = _buttons; };
        }

        /// <summary>
        /// PagedSource is refilled only when Source, PageSize or PageIndex is set, so adding items
        /// to or removing items from the same Source collection leaves the page unchanged in this
        /// stub.
        /// </summary>
        public static readonly DependencyProperty SourceProperty = DependencyProperty.Register(nameof(Source), typeof(IEnumerable), typeof(RadDataPager),
            new PropertyMetadata(null, (d, e) => ((RadDataPager)d).Fill()));
        public IEnumerable Source { get => (IEnumerable)GetValue(SourceProperty); set => SetValue(SourceProperty, value); }

        public static readonly DependencyProperty PageSizeProperty = DependencyProperty.Register(nameof(PageSize), typeof(int), typeof(RadDataPager),
            new PropertyMetadata(0, (d, e) => ((RadDataPager)d).Fill()));
        public int PageSize { get => (int)GetValue(PageSizeProperty); set => SetValue(PageSizeProperty, value); }

        public static readonly DependencyProperty PageIndexProperty = DependencyProperty.Register(nameof(PageIndex), typeof(int), typeof(RadDataPager),
            new FrameworkPropertyMetadata(0, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, (d, e) =>
            {
                var p = (RadDataPager)d;
                p.Fill();
                p.PageIndexChanged?.Invoke(p, new PageIndexChangedEventArgs((int)e.OldValue, (int)e.NewValue));
            }));
        public int PageIndex { get => (int)GetValue(PageIndexProperty); set => SetValue(PageIndexProperty, value); }

        public Telerik.Windows.Data.DataItemCollection PagedSource { get; } = new Telerik.Windows.Data.DataItemCollection();
        public int ItemCount => Source?.Cast<object>().Count() ?? 0;
        public int PageCount => PageSize <= 0 ? 1 : Math.Max(1, (ItemCount + PageSize - 1) / PageSize);
        /// <summary>
        /// DisplayMode, AutoEllipsisMode and NumericButtonCount are kept but never read in this
        /// stub, which always draws the same four buttons and a page text, while Telerik's pager
        /// builds its buttons from these settings.
        /// </summary>
        public PagerDisplayModes DisplayMode { get; set; } = PagerDisplayModes.FirstLastPreviousNextNumeric;
        public AutoEllipsisModes AutoEllipsisMode { get; set; }
        public int NumericButtonCount { get; set; } = 5;
        public bool IsTotalItemCountFixed { get; set; }

        public event EventHandler<PageIndexChangedEventArgs> PageIndexChanged;

        public bool MoveToPage(int index) { if (index < 0 || index >= PageCount) return false; PageIndex = index; return true; }
        public bool MoveToFirstPage() => MoveToPage(0);
        public bool MoveToLastPage() => MoveToPage(PageCount - 1);
        public bool MoveToNextPage() => MoveToPage(PageIndex + 1);
        public bool MoveToPreviousPage() => MoveToPage(PageIndex - 1);

        private void Fill()
        {
            PagedSource.Clear();
            var items = Source?.Cast<object>() ?? Enumerable.Empty<object>();
            if (PageSize > 0) items = items.Skip(PageIndex * PageSize).Take(PageSize);
            foreach (var item in items) PagedSource.Add(item);
            _buttons.Children.Clear();
            Add("|<", MoveToFirstPage); Add("<", MoveToPreviousPage);
            _buttons.Children.Add(new TextBlock { Text = $" {PageIndex + 1} / {PageCount} ", VerticalAlignment = VerticalAlignment.Center });
            Add(">", MoveToNextPage); Add(">|", MoveToLastPage);
        }

        private void Add(string text, Func<bool> move)
        {
            var b = new Button { Content = text, MinWidth = 24, Margin = new Thickness(1) };
            b.Click += (s, e) => move();
            _buttons.Children.Add(b);
        }
    }
}
