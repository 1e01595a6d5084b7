// Stand-in for the commercial Telerik UI for WPF library (assembly Telerik.Windows.Controls.DataVisualization; chart view, timeline, barcode, property grid):
// plain WPF/.NET code, called members only. The charts keep their series and points; they draw no plot.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;

namespace Telerik.Charting
{
    public abstract class DataPoint { public object DataItem { get; set; } public string Label { get; set; } }
    public class CategoricalDataPoint : DataPoint { public object Category { get; set; } public double? Value { get; set; } }
    public class DataPointCollection<T> : ObservableCollection<T> where T : DataPoint { }
    public enum AxisLabelFitMode { None, MultiLine, Rotate }
}

namespace Telerik.Windows.Controls.ChartView
{
    using Telerik.Charting;

    public abstract class Axis : Control
    {
        public AxisLabelFitMode LabelFitMode { get; set; }
        public double LineThickness { get; set; } = 1;
        public string LabelFormat { get; set; }
        public object Title { get; set; }
    }
    public class CategoricalAxis : Axis { }
    public class DateTimeCategoricalAxis : CategoricalAxis { }
    public class LinearAxis : Axis { public double Minimum { get; set; } = double.NaN; public double Maximum { get; set; } = double.NaN; public double MajorStep { get; set; } }

    public class SeriesLegendSettings { public string Title { get; set; } }

    public abstract class ChartSeries : Control
    {
        public static readonly DependencyProperty ItemsSourceProperty = DependencyProperty.Register(nameof(ItemsSource), typeof(IEnumerable), typeof(ChartSeries));
        public IEnumerable ItemsSource { get => (IEnumerable)GetValue(ItemsSourceProperty); set => SetValue(ItemsSourceProperty, value); }
        public SeriesLegendSettings LegendSettings { get; set; }
        public bool ShowLabels { get; set; }
    }

    public abstract class CategoricalSeries : ChartSeries
    {
        public DataPointCollection<CategoricalDataPoint> DataPoints { get; } = new DataPointCollection<CategoricalDataPoint>();
        public object CategoryBinding { get; set; }
        public object ValueBinding { get; set; }
    }

    public class BarSeries : CategoricalSeries { }
    public class LineSeries : CategoricalSeries { public Brush Stroke { get; set; } public double StrokeThickness { get; set; } }
    public class AreaSeries : LineSeries { }

    public enum GridLineVisibility { None = 0, X = 1, Y = 2, XY = 3 }
    public class CartesianChartGrid : Control { public GridLineVisibility MajorLinesVisibility { get; set; } }
}

namespace Telerik.Windows.Controls
{
    using Telerik.Windows.Controls.ChartView;

    public class ChartPalette { public string Name { get; set; } public override string ToString() => Name; }
    /// <summary>
    /// Palettes here carry only a name and no brushes, so choosing one colors nothing, unlike
    /// Telerik, whose palettes give the series their fills.
    /// </summary>
    public static class ChartPalettes
    {
        public static ChartPalette VisualStudio2013 { get; } = new ChartPalette { Name = "VisualStudio2013" };
        public static ChartPalette Windows8 { get; } = new ChartPalette { Name = "Windows8" };
        public static ChartPalette Office2016 { get; } = new ChartPalette { Name = "Office2016" };
        public static ChartPalette Summer { get; } = new ChartPalette { Name = "Summer" };
    }

    public class LegendItem { public string Title { get; set; } public Brush MarkerFill { get; set; } }
    public class LegendItemCollection : ObservableCollection<LegendItem> { }

    /// <summary>Legend: a list of the legend items' titles.</summary>
    public class RadLegend : ItemsControl
    {
        public new LegendItemCollection Items { get => ItemsSource as LegendItemCollection; set { ItemsSource = value; DisplayMemberPath = nameof(LegendItem.Title); } }
    }

    public class PresenterCollection<T> : ObservableCollection<T> { }

    /// <summary>Cartesian chart: axes, series; LegendItems has one entry per series with legend settings.</summary>
    [System.Windows.Markup.ContentProperty(nameof(Series))]
    public class RadCartesianChart : Control
    {
        public RadCartesianChart()
        {
            // Rebuilt from the series on every change; the legend items get only a title and no
            // MarkerFill, unlike Telerik, which fills the markers from the palette.
            Series.CollectionChanged += (s, e) =>
            {
                LegendItems.Clear();
                foreach (var series in Series.Where(x => x.LegendSettings != null)) LegendItems.Add(new LegendItem { Title = series.LegendSettings.Title });
            };
        }
        public Axis HorizontalAxis { get; set; }
        public Axis VerticalAxis { get; set; }
        public PresenterCollection<CategoricalSeries> Series { get; } = new PresenterCollection<CategoricalSeries>();
        public ChartPalette Palette { get; set; }
        public CartesianChartGrid Grid { get; set; } = new CartesianChartGrid();
        public LegendItemCollection LegendItems { get; } = new LegendItemCollection();
    }

}

namespace Telerik.Windows.Controls
{
    using Telerik.Windows.Controls.ChartView;

    public enum TimelineNavigationMode { Auto, Manual }
    public enum TimelineResizeMode { Standard, Inverted }

    public abstract class IntervalBase : DependencyObject { }
    public class YearInterval : IntervalBase { }
    public class MonthInterval : IntervalBase { }
    public class WeekInterval : IntervalBase { }
    public class DayInterval : IntervalBase { }

    /// <summary>Timeline of items (start / duration members) between PeriodStart and PeriodEnd: a plain item list.</summary>
    public class RadTimeline : ItemsControl
    {
        public string StartPath { get; set; }
        public string DurationPath { get; set; }
        public string GroupPath { get; set; }
        public DateTime PeriodStart { get; set; }
        public DateTime PeriodEnd { get; set; }
        public DateTime VisiblePeriodStart { get; set; }
        public DateTime VisiblePeriodEnd { get; set; }
        public DataTemplate TimelineItemTemplate { get => ItemTemplate; set => ItemTemplate = value; }
        public DataTemplate GroupTemplate { get; set; }
        public ObservableCollection<IntervalBase> Intervals { get; } = new ObservableCollection<IntervalBase>();
        public bool ShowNavigationControls { get; set; }
        public TimelineNavigationMode NavigationMode { get; set; }
        public TimelineResizeMode ResizeMode { get; set; }
        /// <summary>Marks shown over the timeline (items with a date).</summary>
        public System.Collections.IEnumerable AnnotationsSource { get; set; }
        public static readonly DependencyProperty SelectedItemProperty = DependencyProperty.Register(nameof(SelectedItem), typeof(object), typeof(RadTimeline));
        public object SelectedItem { get => GetValue(SelectedItemProperty); set => SetValue(SelectedItemProperty, value); }
        public RadTimeline() { PreviewMouseLeftButtonUp += (s, e) => SelectedItem = (e.OriginalSource as FrameworkElement)?.DataContext; }
    }

    /// <summary>Code 93 barcode: shows its text (no bars are drawn).</summary>
    public class RadBarcode93 : ContentControl
    {
        public string Text { get => Content as string; set => Content = value; }

        /// <summary>Writes the control as drawn (here its text) to an image file with the given encoder.</summary>
        public void ExportToImage(string fileName, System.Windows.Media.Imaging.BitmapEncoder encoder)
        {
            Measure(new Size(double.PositiveInfinity, double.PositiveInfinity));
            Arrange(new Rect(DesiredSize));
            var bitmap = new System.Windows.Media.Imaging.RenderTargetBitmap(Math.Max(1, (int)ActualWidth), Math.Max(1, (int)ActualHeight), 96, 96, PixelFormats.Pbgra32);
            bitmap.Render(this);
            encoder.Frames.Add(System.Windows.Media.Imaging.BitmapFrame.Create(bitmap));
            using (var stream = System.IO.File.Create(fileName)) encoder.Save(stream);
        }
    }

    public class PropertyDefinition : DependencyObject
    {
        public string Name { get; set; }
        public string DisplayName { get; set; }
        public string Description { get; set; }
        public string SourcePropertyName { get; set; }
        public string GroupName { get; set; }
        public bool IsReadOnly { get; set; }
    }

    /// <summary>Property grid: edits the item's properties named by the definitions (a plain list of the values).</summary>
    [System.Windows.Markup.ContentProperty(nameof(PropertyDefinitions))]
    public class RadPropertyGrid : ItemsControl
    {
        /// <summary>
        /// Item is only stored and nothing reads it, and AutoGeneratePropertyDefinitions and
        /// IsReadOnly are ignored, so no editor fields appear, unlike Telerik's property grid,
        /// which generates fields for the item's properties.
        /// </summary>
        public static readonly DependencyProperty ItemProperty = DependencyProperty.Register(nameof(Item), typeof(object), typeof(RadPropertyGrid));
        public object Item { get => GetValue(ItemProperty); set => SetValue(ItemProperty, value); }
        public bool IsReadOnly { get; set; }
        public bool AutoGeneratePropertyDefinitions { get; set; } = true;
        public Visibility NestedPropertiesVisibility { get; set; }
        public ObservableCollection<PropertyDefinition> PropertyDefinitions { get; } = new ObservableCollection<PropertyDefinition>();
    }
}
