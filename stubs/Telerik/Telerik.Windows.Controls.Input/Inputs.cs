// Stand-in for the commercial Telerik UI for WPF library (assembly Telerik.Windows.Controls.Input): plain WPF/.NET code, called members only.
using System;
using System.Collections;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Globalization;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;

namespace Telerik.Windows.Controls
{
    public class RadComboBox : ComboBox
    {
        [TypeConverter(typeof(LengthConverter))]
        public double DropDownHeight { get => MaxDropDownHeight; set => MaxDropDownHeight = double.IsNaN(value) ? SystemParameters.PrimaryScreenHeight / 3 : value; }
    }

    public class RadComboBoxItem : ComboBoxItem { }

    public class RadSlider : Slider { }

    public enum InputMode { DatePicker, TimePicker, DateTimePicker }
    public enum TimeListStyle { NoAmPm, AmPm }
    public enum TimeSelectionMode { Wraparound, Restricted }

    /// <summary>Date (and time) picker on the WPF DatePicker; SelectedValue / SelectedDate / SelectedTime are one value.</summary>
    public class RadDateTimePicker : DatePicker
    {
        public static readonly RoutedEvent SelectionChangedEvent = EventManager.RegisterRoutedEvent(nameof(SelectionChanged), RoutingStrategy.Bubble, typeof(SelectionChangedEventHandler), typeof(RadDateTimePicker));
        public static readonly RoutedEvent DropDownOpenedEvent = EventManager.RegisterRoutedEvent(nameof(DropDownOpened), RoutingStrategy.Bubble, typeof(RoutedEventHandler), typeof(RadDateTimePicker));
        public static readonly RoutedEvent DropDownClosedEvent = EventManager.RegisterRoutedEvent(nameof(DropDownClosed), RoutingStrategy.Bubble, typeof(RoutedEventHandler), typeof(RadDateTimePicker));

        public event SelectionChangedEventHandler SelectionChanged { add => AddHandler(SelectionChangedEvent, value); remove => RemoveHandler(SelectionChangedEvent, value); }
        public event RoutedEventHandler DropDownOpened { add => AddHandler(DropDownOpenedEvent, value); remove => RemoveHandler(DropDownOpenedEvent, value); }
        public event RoutedEventHandler DropDownClosed { add => AddHandler(DropDownClosedEvent, value); remove => RemoveHandler(DropDownClosedEvent, value); }

        public RadDateTimePicker()
        {
            SelectedDateChanged += (s, e) =>
            {
                if (!Equals(SelectedValue, SelectedDate)) SelectedValue = SelectedDate;
                RaiseEvent(new SelectionChangedEventArgs(SelectionChangedEvent, e.RemovedItems, e.AddedItems));
            };
            CalendarOpened += (s, e) => RaiseEvent(new RoutedEventArgs(DropDownOpenedEvent, this));
            CalendarClosed += (s, e) => RaiseEvent(new RoutedEventArgs(DropDownClosedEvent, this));
        }

        public static readonly DependencyProperty SelectedValueProperty = DependencyProperty.Register(nameof(SelectedValue), typeof(DateTime?), typeof(RadDateTimePicker),
            new FrameworkPropertyMetadata(null, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, (d, e) =>
            {
                var p = (RadDateTimePicker)d;
                if (!Equals(p.SelectedDate, e.NewValue)) p.SelectedDate = (DateTime?)e.NewValue;
            }));
        /// <summary>Date and time chosen (the WPF picker's SelectedDate with its time of day).</summary>
        public DateTime? SelectedValue { get => (DateTime?)GetValue(SelectedValueProperty); set => SetValue(SelectedValueProperty, value); }

        /// <summary>Time of day of the selected value.</summary>
        public TimeSpan? SelectedTime
        {
            get => SelectedValue?.TimeOfDay;
            set => SelectedValue = value.HasValue ? (SelectedValue ?? DateTime.Today).Date + value.Value : SelectedValue?.Date;
        }

        public DateTime? SelectableDateStart { get => DisplayDateStart; set => DisplayDateStart = value; }
        public DateTime? SelectableDateEnd { get => DisplayDateEnd; set => DisplayDateEnd = value; }

        public static readonly DependencyProperty IsReadOnlyProperty = DependencyProperty.Register(nameof(IsReadOnly), typeof(bool), typeof(RadDateTimePicker),
            new PropertyMetadata(false, (d, e) => ((UIElement)d).IsHitTestVisible = !(bool)e.NewValue));
        public bool IsReadOnly { get => (bool)GetValue(IsReadOnlyProperty); set => SetValue(IsReadOnlyProperty, value); }

        public CultureInfo Culture { get => Language.GetSpecificCulture(); set => Language = System.Windows.Markup.XmlLanguage.GetLanguage(value.IetfLanguageTag); }
        public object DateTimeWatermarkContent { get; set; }
        public string FormatString { get; set; }
        public InputMode InputMode { get; set; } = InputMode.DateTimePicker;
        public TimeListStyle TimeListHeaderStyle { get; set; }
        public TimeListStyle TimeListFooterStyle { get; set; }
        public TimeSpan TimeListInterval { get; set; } = TimeSpan.FromHours(1);
        public TimeSelectionMode TimeSelectionMode { get; set; }
        public string CurrentDateTimeText => SelectedValue.HasValue ? SelectedValue.Value.ToString(string.IsNullOrEmpty(FormatString) ? "g" : FormatString, Culture) : "";
    }

    public class RadDatePicker : RadDateTimePicker
    {
        public RadDatePicker() { InputMode = InputMode.DatePicker; }
    }

    public class RadDateTimePickerDateTextBox : TextBox { }

    /// <summary>Masked date/time input (a text box holding the value as text in <see cref="FormatString"/>).</summary>
    public class RadMaskedDateTimeInput : TextBox
    {
        public string FormatString { get; set; }
        public string Mask { get; set; }
        public DateTime? Value
        {
            get => DateTime.TryParse(Text, out var d) ? d : (DateTime?)null;
            set => Text = value?.ToString(string.IsNullOrEmpty(FormatString) ? "g" : FormatString) ?? "";
        }
    }

    public class RadCalendar : System.Windows.Controls.Calendar
    {
        public static readonly RoutedEvent SelectionChangedEvent = EventManager.RegisterRoutedEvent(nameof(SelectionChanged), RoutingStrategy.Bubble, typeof(SelectionChangedEventHandler), typeof(RadCalendar));
        public event SelectionChangedEventHandler SelectionChanged { add => AddHandler(SelectionChangedEvent, value); remove => RemoveHandler(SelectionChangedEvent, value); }

        public RadCalendar()
        {
            SelectedDatesChanged += (s, e) => RaiseEvent(new SelectionChangedEventArgs(SelectionChangedEvent, e.RemovedItems, e.AddedItems));
        }

        /// <summary>Telerik selection mode (Single / Multiple / Extended) on the WPF calendar's modes.</summary>
        public new SelectionMode SelectionMode
        {
            get => base.SelectionMode == CalendarSelectionMode.SingleDate ? SelectionMode.Single : SelectionMode.Extended;
            set => base.SelectionMode = value == SelectionMode.Single ? CalendarSelectionMode.SingleDate : CalendarSelectionMode.MultipleRange;
        }
    }

    /// <summary>Text box showing <see cref="WatermarkContent"/> as its tool tip while empty.</summary>
    public class RadWatermarkTextBox : TextBox
    {
        public object WatermarkContent { get; set; }
        public bool IsClearButtonVisible { get; set; }
    }

    public enum ValueFormat { Numeric, Currency, Percentage }

    /// <summary>Numeric up/down on a text box: the value is parsed from and written to the text.</summary>
    public class RadNumericUpDown : TextBox
    {
        public static readonly RoutedEvent ValueChangedEvent = EventManager.RegisterRoutedEvent(nameof(ValueChanged), RoutingStrategy.Bubble, typeof(RadRangeBaseValueChangedEventHandler), typeof(RadNumericUpDown));
        public event RadRangeBaseValueChangedEventHandler ValueChanged { add => AddHandler(ValueChangedEvent, value); remove => RemoveHandler(ValueChangedEvent, value); }

        public static readonly DependencyProperty ValueProperty = DependencyProperty.Register(nameof(Value), typeof(double?), typeof(RadNumericUpDown),
            new FrameworkPropertyMetadata(null, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, OnValueChanged, CoerceValue));
        public double? Value { get => (double?)GetValue(ValueProperty); set => SetValue(ValueProperty, value); }

        public double Minimum { get; set; } = double.MinValue;
        public double Maximum { get; set; } = double.MaxValue;
        public double SmallChange { get; set; } = 1;
        public bool IsInteger { get; set; }
        public int NumberDecimalDigits { get; set; } = 2;
        public ValueFormat ValueFormat { get; set; }

        private static object CoerceValue(DependencyObject d, object value)
        {
            var n = (RadNumericUpDown)d;
            if (!(value is double v)) return value;
            v = Math.Max(n.Minimum, Math.Min(n.Maximum, v));
            return n.IsInteger ? Math.Round(v) : v;
        }

        private static void OnValueChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            var n = (RadNumericUpDown)d;
            var v = (double?)e.NewValue;
            n.Text = v.HasValue ? v.Value.ToString(n.IsInteger ? "0" : "N" + n.NumberDecimalDigits) : "";
            n.RaiseEvent(new RadRangeBaseValueChangedEventArgs(ValueChangedEvent, (double?)e.OldValue, v));
        }

        protected override void OnLostFocus(RoutedEventArgs e)
        {
            Value = double.TryParse(Text, out var v) ? v : (double?)null;
            base.OnLostFocus(e);
        }
    }

    /// <summary>Color chooser (a button showing the selected color; the color is set by code or binding).</summary>
    public class RadColorPicker : Button
    {
        public static readonly DependencyProperty SelectedColorProperty = DependencyProperty.Register(nameof(SelectedColor), typeof(Color), typeof(RadColorPicker),
            new FrameworkPropertyMetadata(Colors.Transparent, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, (d, e) =>
            {
                var p = (RadColorPicker)d;
                p.Background = new SolidColorBrush((Color)e.NewValue);
                p.SelectedColorChanged?.Invoke(p, EventArgs.Empty);
            }));
        public Color SelectedColor { get => (Color)GetValue(SelectedColorProperty); set => SetValue(SelectedColorProperty, value); }

        public event EventHandler SelectedColorChanged;
    }

    /// <summary>Color selector (the color picker without its drop-down).</summary>
    public class RadColorSelector : RadColorPicker { }

    /// <summary>Auto-complete box on an editable combo box: items whose <see cref="TextSearchPath"/> starts with the text.</summary>
    public class RadAutoCompleteBox : ComboBox
    {
        public RadAutoCompleteBox()
        {
            IsEditable = true;
            IsTextSearchEnabled = true;
            SelectedItems = new ObservableCollection<object>();
            base.SelectionChanged += (s, e) =>
            {
                foreach (var item in e.RemovedItems) SelectedItems.Remove(item);
                foreach (var item in e.AddedItems) if (!SelectedItems.Contains(item)) SelectedItems.Add(item);
            };
        }

        public string TextSearchPath { get => TextSearch.GetTextPath(this); set => TextSearch.SetTextPath(this, value); }
        public string SearchText { get => Text; set => Text = value; }
        public SelectionMode SelectionMode { get; set; }
        public ObservableCollection<object> SelectedItems { get; }
    }

    /// <summary>Value member of an auto-complete combo box (kept only).</summary>
    public static class AutoCompleteBox
    {
        public static readonly DependencyProperty ValueMemberPathProperty = DependencyProperty.RegisterAttached("ValueMemberPath", typeof(string), typeof(AutoCompleteBox));
        public static string GetValueMemberPath(DependencyObject d) => (string)d.GetValue(ValueMemberPathProperty);
        public static void SetValueMemberPath(DependencyObject d, string value) => d.SetValue(ValueMemberPathProperty, value);
    }
}

namespace Telerik.Windows.Controls.Calendar
{
    public enum CalendarButtonType { Day, TodayDay, Month, Year, Decade, WeekName, WeekNumber }

    /// <summary>What a calendar button shows (the item given to day-button template/style selectors).</summary>
    public class CalendarButtonContent
    {
        public CalendarButtonContent(DateTime date, string text, CalendarButtonType buttonType) { Date = date; Text = text; ButtonType = buttonType; }
        public DateTime Date { get; }
        public string Text { get; set; }
        public CalendarButtonType ButtonType { get; }
        public bool IsInAnotherView { get; set; }
        public bool IsSelected { get; set; }
        public bool IsEnabled { get; set; } = true;
        public override string ToString() => Text;
    }
}
