// Stand-in for the commercial Telerik UI for WPF library (assembly Telerik.Windows.Controls.ScheduleView): plain WPF/.NET code, called members only.
// The schedule is shown as a plain list of the appointments of the visible range (sorted by start), on a WPF ListBox.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;
using System.Windows.Media;
using Telerik.Windows.Controls.ScheduleView;

namespace Telerik.Windows.Controls.ScheduleView
{
    public enum AppointmentViewMode { Add, Edit, View }
    public enum ColumnLayoutMode { Auto, FitToWidth }
    public enum DateTimeFormat { Custom, Day24Hours, DayOfWeekAbbreviated, DayOfWeek, Hour, Month }
    public enum Precision { PreciseDays, PreciseHours, PreciseMinutes }
    public enum StepScale { Day, Hour, Minute, Month }
    public enum GroupBy { None, HorizontalLocation, VerticalLocation }

    /// <summary>Formats the labels of the time ruler.</summary>
    public class TimeRulerFormatProvider
    {
        public DateTimeFormat Format { get; set; }
        public string CustomFormat { get; set; }
        public Precision Precision { get; set; }
        public int Step { get; set; } = 1;
        public int StepHours { get; set; }
        public StepScale StepScale { get; set; }
    }

    public class TimeRulerFormatProviderCollection : ObservableCollection<TimeRulerFormatProvider> { }

    /// <summary>Maps a data type's members onto appointments (source of a schedule).</summary>
    public class AppointmentSourceMapping
    {
        public Type TargetType { get; set; }
        public string StartMapping { get; set; }
        public string EndMapping { get; set; }
        public string SubjectMapping { get; set; }
    }

    /// <summary>Grouping of appointments by a property path.</summary>
    public class PropertyGroupDescription : GroupDescription
    {
        public Type TargetType { get; set; }
        public string PropertyName { get; set; }
        public string PropertyPath { get; set; }
        public IValueConverter Converter { get; set; }
        public override object GroupNameFromItem(object item, int level, System.Globalization.CultureInfo culture)
            => Telerik.Windows.Data.MemberPath.GetValue(item, PropertyPath ?? PropertyName);
    }

    /// <summary>Source of a schedule: items, their mappings and their groups.</summary>
    public class RadScheduleViewSource
    {
        public IEnumerable Source { get; set; }
        public ObservableCollection<AppointmentSourceMapping> AppointmentSourceMappings { get; } = new ObservableCollection<AppointmentSourceMapping>();
        public ObservableCollection<GroupDescription> GroupDescriptions { get; } = new ObservableCollection<GroupDescription>();
    }
}

namespace Telerik.Windows.Controls
{
    public class SchedulerDialogViewModel : INotifyPropertyChanged
    {
        public event PropertyChangedEventHandler PropertyChanged;
        protected void OnPropertyChanged(string name) => PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(name));
    }

    public class AppointmentDialogViewModel : SchedulerDialogViewModel
    {
        public AppointmentDialogViewModel(IOccurrence occurrence, AppointmentViewMode mode) { Occurrence = occurrence; ViewMode = mode; }
        public IOccurrence Occurrence { get; }
        public AppointmentViewMode ViewMode { get; }
    }

    /// <summary>How one view of the schedule shows time (day, week, month, timeline).</summary>
    public abstract class ViewDefinitionBase : DependencyObject
    {
        public string Title { get; set; }
        public static readonly DependencyProperty DescriptionProperty = DependencyProperty.Register(nameof(Description), typeof(object), typeof(ViewDefinitionBase));
        public object Description { get => GetValue(DescriptionProperty); set => SetValue(DescriptionProperty, value); }
        public string Name { get; set; }
        public int VisibleDays { get; set; } = 1;
        public TimeSpan DayStartTime { get; set; }
        public TimeSpan DayEndTime { get; set; } = TimeSpan.FromDays(1);
        public TimeSpan TimeSlotDuration { get; set; } = TimeSpan.FromMinutes(30);
        public string TimeSlotHeaderFormat { get; set; }
        public string AllDayAreaHeaderText { get; set; }
        public Style AllDayAreaStyle { get; set; }
        public Style AppointmentContainerStyle { get; set; }
        public Style GroupHeaderContainerStyle { get; set; }
        public Style SelectionStyle { get; set; }
        public Style TimeGroupHeaderStyle { get; set; }
        public Style RulerShapeStyle { get; set; }
        public DataTemplate HorizontalGroupHeaderTemplate { get; set; }
        public DataTemplate VerticalGroupHeaderTemplate { get; set; }
        public DataTemplate TimeGroupHeaderTemplate { get; set; }
        public GroupBy GroupBy { get; set; }
        public bool ShowAppointmentsInAllGroups { get; set; }
        public double MinTimeRulerExtent { get; set; }
        public double TimeRulerWidth { get; set; }
        public double ColumnWidth { get; set; }
        public double TimeSlotWidth { get; set; }
        public int NumberOfSlots { get; set; }
        public ColumnLayoutMode ColumnLayoutMode { get; set; }
        public HorizontalAlignment HorizontalContentAlignment { get; set; }
        public TimeRulerFormatProviderCollection TimeRulerFormatProviders { get; } = new TimeRulerFormatProviderCollection();

        /// <summary>First day of the view that shows <paramref name="date"/>.</summary>
        public virtual DateTime GetVisibleRangeStart(DateTime date) => date.Date;
    }

    /// <summary>Chooses a style for slots and appointments of a view.</summary>
    public class ScheduleViewStyleSelector : StyleSelector
    {
        public virtual Style SelectStyle(object item, DependencyObject container, ViewDefinitionBase activeViewDefinition) => null;
        public override Style SelectStyle(object item, DependencyObject container) => SelectStyle(item, container, null);
    }

    /// <summary>Chooses the style of an appointment item by its orientation in the view.</summary>
    public class OrientedAppointmentItemStyleSelector : ScheduleViewStyleSelector
    {
        public Style HorizontalStyle { get; set; }
        public Style VerticalStyle { get; set; }
        public override Style SelectStyle(object item, DependencyObject container, ViewDefinitionBase activeViewDefinition)
            => activeViewDefinition is TimelineViewDefinition ? HorizontalStyle : VerticalStyle;
    }

    public class DayViewDefinition : ViewDefinitionBase { }
    public class WeekViewDefinition : ViewDefinitionBase
    {
        public WeekViewDefinition() { VisibleDays = 7; }
        /// <summary>
        /// The week always starts on Monday here. (DayOfWeek + 6) % 7 gives the days to step back:
        /// 0 for Monday, 2 for Wednesday, 6 for Sunday. Telerik's week view follows its
        /// first-day-of-week setting instead.
        /// </summary>
        public override DateTime GetVisibleRangeStart(DateTime date) => date.Date.AddDays(-(((int)date.DayOfWeek + 6) % 7));
    }
    public class MonthViewDefinition : ViewDefinitionBase
    {
        public MonthViewDefinition() { VisibleDays = 42; }
        /// <summary>
        /// The range starts on the first of the month itself and runs 42 days. Telerik's month view
        /// begins on the first day of the week that holds the first of the month.
        /// </summary>
        public override DateTime GetVisibleRangeStart(DateTime date) => new DateTime(date.Year, date.Month, 1);
    }
    public class TimelineViewDefinition : ViewDefinitionBase
    {
        public TimelineViewDefinition() { VisibleDays = 7; }
        public TimeSpan VisibleRange { get => TimeSpan.FromDays(VisibleDays); set => VisibleDays = Math.Max(1, (int)value.TotalDays); }
        /// <summary>Spacing of the small and large ticks of the time ruler (kept only: the list shows no ruler).</summary>
        public FixedTickProvider MinorTickLength { get; set; }
        public FixedTickProvider MajorTickLength { get; set; }
    }
    /// <summary>A tick spacing of one fixed interval.</summary>
    public class FixedTickProvider
    {
        public FixedTickProvider(DateTimeInterval interval) { Interval = interval; }
        public DateTimeInterval Interval { get; }
    }
    /// <summary>An interval of minutes, hours, days, weeks and months.</summary>
    public struct DateTimeInterval
    {
        public DateTimeInterval(int minutes, int hours, int days, int weeks, int months) { Minutes = minutes; Hours = hours; Days = days; Weeks = weeks; Months = months; }
        public int Minutes { get; }
        public int Hours { get; }
        public int Days { get; }
        public int Weeks { get; }
        public int Months { get; }
    }
    public class AgendaViewDefinition : ViewDefinitionBase { }

    public class ViewDefinitionCollection : ObservableCollection<ViewDefinitionBase> { }

    public class AppointmentDeletingEventArgs : CancelEventArgs
    {
        public AppointmentDeletingEventArgs(IAppointment appointment) { Appointment = appointment; }
        public IAppointment Appointment { get; }
        public bool Handled { get; set; }
    }

    public class AppointmentEditingEventArgs : CancelEventArgs
    {
        public AppointmentEditingEventArgs(IAppointment appointment) { Appointment = appointment; }
        public IAppointment Appointment { get; }
        public bool Handled { get; set; }
    }

    public class AppointmentEditedEventArgs : EventArgs
    {
        public AppointmentEditedEventArgs(IAppointment appointment) { Appointment = appointment; }
        public IAppointment Appointment { get; }
        public bool Handled { get; set; }
    }

    public class AppointmentCreatingEventArgs : CancelEventArgs
    {
        public AppointmentCreatingEventArgs(IAppointment appointment) { Appointment = appointment; }
        public IAppointment Appointment { get; }
        public bool Handled { get; set; }
    }

    public class AppointmentCreatedEventArgs : EventArgs
    {
        public AppointmentCreatedEventArgs(IAppointment appointment) { CreatedAppointment = appointment; }
        public IAppointment CreatedAppointment { get; }
        public IAppointment Appointment => CreatedAppointment;
        public bool Handled { get; set; }
    }

    public class AppointmentSavingEventArgs : CancelEventArgs
    {
        public AppointmentSavingEventArgs(IAppointment appointment) { Appointment = appointment; }
        public IAppointment Appointment { get; }
        public bool Handled { get; set; }
    }

    /// <summary>A dialog of the schedule is about to open (set Cancel to skip it; DefaultDialogResult is then the answer).</summary>
    public class ShowDialogEventArgs : CancelEventArgs
    {
        public ShowDialogEventArgs(SchedulerDialogViewModel dialogViewModel) { DialogViewModel = dialogViewModel; }
        public SchedulerDialogViewModel DialogViewModel { get; }
        public bool? DefaultDialogResult { get; set; }
        public bool Handled { get; set; }
    }

    /// <summary>Schedule view: the appointments of the visible range, with the Telerik events around adding, editing and deleting.</summary>
    public class RadScheduleView : ListBox
    {
        public RadScheduleView()
        {
            DisplayMemberPath = nameof(Appointment.Subject);
            ViewDefinitions.CollectionChanged += (s, e) => { if (ActiveViewDefinition == null && ViewDefinitions.Count > 0) ActiveViewDefinition = ViewDefinitions[0]; };
            KeyDown += (s, e) => { if (e.Key == System.Windows.Input.Key.Delete && SelectedAppointment != null) { DeleteAppointment(SelectedAppointment); e.Handled = true; } };
            MouseDoubleClick += (s, e) => { if (SelectedAppointment != null) EditAppointment(SelectedAppointment); };
            SelectionChanged += (s, e) => SelectedAppointment = SelectedItem as IAppointment;
        }

        public static readonly DependencyProperty AppointmentsSourceProperty = DependencyProperty.Register(nameof(AppointmentsSource), typeof(IEnumerable), typeof(RadScheduleView),
            new PropertyMetadata(null, (d, e) => ((RadScheduleView)d).Refill()));
        public IEnumerable AppointmentsSource { get => (IEnumerable)GetValue(AppointmentsSourceProperty); set => SetValue(AppointmentsSourceProperty, value); }

        /// <summary>
        /// This source, SpecialSlotsSource and GroupDescriptionsSource are only stored. The list
        /// neither groups by resource nor marks special slots, as Telerik's schedule does.
        /// </summary>
        public static readonly DependencyProperty ResourceTypesSourceProperty = DependencyProperty.Register(nameof(ResourceTypesSource), typeof(IEnumerable), typeof(RadScheduleView));
        public IEnumerable ResourceTypesSource { get => (IEnumerable)GetValue(ResourceTypesSourceProperty); set => SetValue(ResourceTypesSourceProperty, value); }

        public static readonly DependencyProperty SpecialSlotsSourceProperty = DependencyProperty.Register(nameof(SpecialSlotsSource), typeof(IEnumerable), typeof(RadScheduleView));
        public IEnumerable SpecialSlotsSource { get => (IEnumerable)GetValue(SpecialSlotsSourceProperty); set => SetValue(SpecialSlotsSourceProperty, value); }

        public static readonly DependencyProperty GroupDescriptionsSourceProperty = DependencyProperty.Register(nameof(GroupDescriptionsSource), typeof(IEnumerable), typeof(RadScheduleView));
        public IEnumerable GroupDescriptionsSource { get => (IEnumerable)GetValue(GroupDescriptionsSourceProperty); set => SetValue(GroupDescriptionsSourceProperty, value); }

        public static readonly DependencyProperty ViewDefinitionsProperty = DependencyProperty.Register(nameof(ViewDefinitions), typeof(ViewDefinitionCollection), typeof(RadScheduleView),
            new PropertyMetadata(null));
        public ViewDefinitionCollection ViewDefinitions
        {
            get { var v = (ViewDefinitionCollection)GetValue(ViewDefinitionsProperty); if (v == null) { v = new ViewDefinitionCollection(); SetValue(ViewDefinitionsProperty, v); } return v; }
            set => SetValue(ViewDefinitionsProperty, value);
        }
        public ViewDefinitionCollection TimelineViewDefinitions => ViewDefinitions;

        public ResourceTypeCollection ResourceTypes { get; } = new ResourceTypeCollection();

        public static readonly DependencyProperty ActiveViewDefinitionProperty = DependencyProperty.Register(nameof(ActiveViewDefinition), typeof(ViewDefinitionBase), typeof(RadScheduleView),
            new PropertyMetadata(null, (d, e) => { var s = (RadScheduleView)d; s.Refill(); s.ViewChanged?.Invoke(s, EventArgs.Empty); }));
        public ViewDefinitionBase ActiveViewDefinition { get => (ViewDefinitionBase)GetValue(ActiveViewDefinitionProperty); set => SetValue(ActiveViewDefinitionProperty, value); }

        public int ActiveViewDefinitionIndex
        {
            get => ActiveViewDefinition == null ? -1 : ViewDefinitions.IndexOf(ActiveViewDefinition);
            set => ActiveViewDefinition = value >= 0 && value < ViewDefinitions.Count ? ViewDefinitions[value] : null;
        }

        public static readonly DependencyProperty CurrentDateProperty = DependencyProperty.Register(nameof(CurrentDate), typeof(DateTime), typeof(RadScheduleView),
            new FrameworkPropertyMetadata(DateTime.Today, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, (d, e) => ((RadScheduleView)d).Refill()));
        public DateTime CurrentDate { get => (DateTime)GetValue(CurrentDateProperty); set => SetValue(CurrentDateProperty, value); }

        public static readonly DependencyProperty SelectedAppointmentProperty = DependencyProperty.Register(nameof(SelectedAppointment), typeof(IAppointment), typeof(RadScheduleView),
            new FrameworkPropertyMetadata(null, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, (d, e) => { var s = (RadScheduleView)d; if (!Equals(s.SelectedItem, e.NewValue)) s.SelectedItem = e.NewValue; }));
        public IAppointment SelectedAppointment { get => (IAppointment)GetValue(SelectedAppointmentProperty); set => SetValue(SelectedAppointmentProperty, value); }
        /// <summary>All selected appointments (the list's selected items).</summary>
        public IList<IAppointment> SelectedAppointments => SelectedItems.OfType<IAppointment>().ToList();

        /// <summary>Brings a slot's day into view (an item: the list scrolls to it).</summary>
        public void ScrollIntoView(object item, bool scrollToStart)
        {
            if (item is IDateSpan span) CurrentDate = span.Start.Date; else ScrollIntoView(item);
        }

        public static readonly DependencyProperty SelectedSlotProperty = DependencyProperty.Register(nameof(SelectedSlot), typeof(Slot), typeof(RadScheduleView),
            new FrameworkPropertyMetadata(null, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault));
        public Slot SelectedSlot { get => (Slot)GetValue(SelectedSlotProperty); set => SetValue(SelectedSlotProperty, value); }

        public static readonly DependencyProperty DragDropBehaviorProperty = DependencyProperty.Register(nameof(DragDropBehavior), typeof(ScheduleViewDragDropBehavior), typeof(RadScheduleView));
        public ScheduleViewDragDropBehavior DragDropBehavior { get => (ScheduleViewDragDropBehavior)GetValue(DragDropBehaviorProperty); set => SetValue(DragDropBehaviorProperty, value); }

        public static readonly DependencyProperty SelectedDateProperty = DependencyProperty.Register(nameof(SelectedDate), typeof(DateTime?), typeof(RadScheduleView),
            new FrameworkPropertyMetadata(null, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, (d, e) => { if (e.NewValue is DateTime t) ((RadScheduleView)d).CurrentDate = t; }));
        public DateTime? SelectedDate { get => (DateTime?)GetValue(SelectedDateProperty); set => SetValue(SelectedDateProperty, value); }

        public static readonly DependencyProperty IsReadOnlyProperty = DependencyProperty.Register(nameof(IsReadOnly), typeof(bool), typeof(RadScheduleView));
        public bool IsReadOnly { get => (bool)GetValue(IsReadOnlyProperty); set => SetValue(IsReadOnlyProperty, value); }

        /// <summary>The days shown: from the active view's start for CurrentDate, VisibleDays long.</summary>
        public DateSpan VisibleRange
        {
            get
            {
                var def = ActiveViewDefinition;
                var start = def?.GetVisibleRangeStart(CurrentDate) ?? CurrentDate.Date;
                return new DateSpan(start, start.AddDays(def?.VisibleDays ?? 1));
            }
        }

        /// <summary>The date and time at the top of the time ruler (the current date at the time scrolled to).</summary>
        public DateTime FirstVisibleTime { get; private set; }
        /// <summary>
        /// This only records the time, and alignToTop and animate are ignored; nothing scrolls.
        /// Telerik's control scrolls its time ruler to that time.
        /// </summary>
        public void ScrollTimeRuler(TimeSpan time, bool alignToTop, bool animate) => FirstVisibleTime = CurrentDate.Date + time;

        // settings that only change the look of the real schedule
        public TimeSpan DayStartTime { get; set; }
        public TimeSpan DayEndTime { get; set; } = TimeSpan.FromDays(1);
        public TimeSpan TimeSlotLength { get; set; }
        public TimeSpan VisibleRangeStart { get; set; }
        public string VisibleTimeRange { get; set; }
        public TimeSpan IsBusyIndicatorShowDelay { get; set; }
        public string AgendaModeStyle { get; set; }
        public int AgendaNumberOfWeeks { get; set; }
        public bool AutoAssignResources { get; set; }
        public string EditSettings { get; set; }
        public bool EnableDragDropOperations { get; set; }
        public bool IsContentPreserved { get; set; }
        public bool IsDragDropEnabled { get; set; }
        public bool IsResizeEnabled { get; set; }
        public bool IsWeekendHighlightingEnabled { get; set; }
        public string LayoutMode { get; set; }
        public string PeriodDisplayMode { get; set; }
        public ResizeMode ResizeMode { get; set; }
        public bool ScrollToCurrentTime { get; set; }
        public string SelectionChangeMode { get; set; }
        public bool ShowAllAppointments { get; set; }
        public string ViewType { get; set; }
        public ObservableCollection<object> Behaviors { get; } = new ObservableCollection<object>();

        public event EventHandler<AppointmentDeletingEventArgs> AppointmentDeleting;
        public event EventHandler<AppointmentEditedEventArgs> AppointmentDeleted;
        public event EventHandler<AppointmentEditingEventArgs> AppointmentEditing;
        public event EventHandler<AppointmentEditedEventArgs> AppointmentEdited;
        public event EventHandler<AppointmentCreatingEventArgs> AppointmentCreating;
        public event EventHandler<AppointmentCreatedEventArgs> AppointmentCreated;
        public event EventHandler<AppointmentSavingEventArgs> AppointmentSaving;
        public event EventHandler<ShowDialogEventArgs> ShowDialog;
        public event EventHandler VisibleRangeChanged;
        public event EventHandler ViewChanged;
        public event EventHandler<AppointmentCreatingEventArgs> CreatingAppointment;
        public event EventHandler<EventArgs> AppointmentCategoryRequested;
        public event EventHandler<EventArgs> AppointmentDragStarting;
        public event EventHandler<EventArgs> AppointmentDragEnded;
        public event EventHandler<EventArgs> AppointmentResizeStarting;
        public event EventHandler<EventArgs> AppointmentResizeEnded;
        public event EventHandler<EventArgs> DataRequested;
        public event EventHandler<EventArgs> OpenDefaultEditor;
        public event EventHandler<EventArgs> ResourceAdding;
        public event EventHandler<EventArgs> SelectedItemChanged;

        private IList SourceList => AppointmentsSource as IList;

        /// <summary>Asks (ShowDialog, then AppointmentDeleting) and removes the appointment from the source.</summary>
        public bool DeleteAppointment(IAppointment appointment)
        {
            if (IsReadOnly || !Confirm(new SchedulerDialogViewModel())) return false;
            var deleting = new AppointmentDeletingEventArgs(appointment);
            AppointmentDeleting?.Invoke(this, deleting);
            if (deleting.Cancel) return false;
            SourceList?.Remove(appointment);
            AppointmentDeleted?.Invoke(this, new AppointmentEditedEventArgs(appointment));
            Refill();
            return true;
        }

        /// <summary>Raises AppointmentEditing / ShowDialog / AppointmentSaving / AppointmentEdited around an edit.</summary>
        public bool EditAppointment(IAppointment appointment)
        {
            if (IsReadOnly) return false;
            var editing = new AppointmentEditingEventArgs(appointment);
            AppointmentEditing?.Invoke(this, editing);
            if (editing.Cancel || !Confirm(new AppointmentDialogViewModel(new Occurrence(appointment), AppointmentViewMode.Edit))) return false;
            var saving = new AppointmentSavingEventArgs(appointment);
            AppointmentSaving?.Invoke(this, saving);
            if (saving.Cancel) return false;
            AppointmentEdited?.Invoke(this, new AppointmentEditedEventArgs(appointment));
            Refill();
            return true;
        }

        /// <summary>Adds an appointment for the selected slot (AppointmentCreating may cancel).</summary>
        public IAppointment CreateAppointment(IAppointment appointment)
        {
            if (IsReadOnly) return null;
            var creating = new AppointmentCreatingEventArgs(appointment);
            AppointmentCreating?.Invoke(this, creating);
            CreatingAppointment?.Invoke(this, creating);
            if (creating.Cancel || !Confirm(new AppointmentDialogViewModel(new Occurrence(appointment), AppointmentViewMode.Add))) return null;
            SourceList?.Add(appointment);
            AppointmentCreated?.Invoke(this, new AppointmentCreatedEventArgs(appointment));
            Refill();
            return appointment;
        }

        /// <summary>
        /// No dialog is ever shown here. With no ShowDialog handler, or one that leaves Cancel
        /// false, the answer counts as yes. A cancelled dialog counts as yes only when
        /// DefaultDialogResult is true. Telerik's control would open its own editing or
        /// confirmation dialog, so in this stub an edit by itself changes nothing on the
        /// appointment.
        /// </summary>
        private bool Confirm(SchedulerDialogViewModel dialog)
        {
            var args = new ShowDialogEventArgs(dialog);
            ShowDialog?.Invoke(this, args);
            return !args.Cancel || args.DefaultDialogResult == true;
        }

        /// <summary>
        /// ItemsSource gets a new list, a snapshot of the appointments that overlap the visible
        /// range. Items later added to, removed from or moved within AppointmentsSource show only
        /// after the next refill: a new CurrentDate, view or source, or this control's own create,
        /// edit or delete. Telerik's schedule follows collection and property changes as they
        /// happen. The range end is exclusive, so an appointment that ends exactly at the range
        /// start is left out.
        /// </summary>
        private void Refill()
        {
            var range = VisibleRange;
            ItemsSource = AppointmentsSource?.OfType<IAppointment>().Where(a => a.End > range.Start && a.Start < range.End).OrderBy(a => a.Start).ToList();
            VisibleRangeChanged?.Invoke(this, EventArgs.Empty);
        }
    }

    /// <summary>Header of a resource group in the schedule (target type of group header styles); its date formats are kept.</summary>
    public class GroupHeader : ContentControl
    {
        public static readonly DependencyProperty SubHeaderFormatProperty = DependencyProperty.Register(nameof(SubHeaderFormat), typeof(string), typeof(GroupHeader));
        public string SubHeaderFormat { get => (string)GetValue(SubHeaderFormatProperty); set => SetValue(SubHeaderFormatProperty, value); }
        public static readonly DependencyProperty ContentFormatProperty = DependencyProperty.Register(nameof(ContentFormat), typeof(string), typeof(GroupHeader));
        public string ContentFormat { get => (string)GetValue(ContentFormatProperty); set => SetValue(ContentFormatProperty, value); }
    }

    /// <summary>Context menu of the schedule, with its alignment setting (kept).</summary>
    public class RadContextMenuExtension : RadContextMenu
    {
        public HorizontalAlignment ContextMenuHorizontalAlignment { get; set; }
    }
}
