// Stand-in for the commercial Telerik UI for WPF library (assembly Telerik.Windows.Controls.ScheduleView): plain WPF/.NET code, called members only.
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Windows;
using System.Windows.Media;

namespace Telerik.Windows.Controls.ScheduleView
{
    using Telerik.Windows.Controls;

    public interface IDateSpan
    {
        DateTime Start { get; }
        DateTime End { get; }
    }

    public class DateSpan : IDateSpan
    {
        protected DateSpan() { }
        public DateSpan(DateTime start, DateTime end) { Start = start; End = end; }
        public DateTime Start { get; set; }
        public DateTime End { get; set; }
    }

    public interface IOccurrence : IDateSpan
    {
        IAppointment Appointment { get; }
    }

    public interface IAppointment : INotifyPropertyChanged
    {
        string Subject { get; set; }
        DateTime Start { get; set; }
        DateTime End { get; set; }
        bool IsAllDayEvent { get; set; }
        IList<IResource> Resources { get; }
    }

    public enum Importance { None, Low, High }

    [Flags]
    public enum RecurrenceDays { None = 0, Sunday = 1, Monday = 2, Tuesday = 4, Wednesday = 8, Thursday = 16, Friday = 32, Saturday = 64, WeekDays = 62, WeekendDays = 65, EveryDay = 127 }
    public enum RecurrenceFrequency { None, Minutely, Hourly, Daily, Weekly, Monthly, Yearly }

    /// <summary>When an appointment repeats.</summary>
    public class RecurrencePattern
    {
        public RecurrencePattern() { }
        public RecurrencePattern(int? dayOfMonth, RecurrenceDays daysOfWeekMask, RecurrenceFrequency frequency, int interval, int? monthOfYear = null, int? dayOrdinal = null)
        {
            DaysOfMonth = dayOfMonth.HasValue ? new[] { dayOfMonth.Value } : null; DaysOfWeekMask = daysOfWeekMask; Frequency = frequency; Interval = interval; MonthOfYear = monthOfYear; DayOrdinal = dayOrdinal;
        }
        public int[] DaysOfMonth { get; set; }
        public RecurrenceDays DaysOfWeekMask { get; set; }
        public RecurrenceFrequency Frequency { get; set; }
        public int Interval { get; set; } = 1;
        public int? MonthOfYear { get; set; }
        public int? DayOrdinal { get; set; }
        public int? MaxOccurrences { get; set; }
        public DateTime? RepeatUntil { get; set; }
    }

    /// <summary>
    /// The rule and its pattern are only stored. Nothing in this stub expands them, so a recurring
    /// appointment appears once, at its own Start and End. Telerik's schedule shows an occurrence
    /// for each repetition.
    /// </summary>
    public class RecurrenceRule
    {
        public RecurrenceRule() { }
        public RecurrenceRule(RecurrencePattern pattern) { Pattern = pattern; }
        public RecurrencePattern Pattern { get; set; }
    }

    /// <summary>Appointment: subject, time span, resources, category, marker.</summary>
    public class AppointmentBase : IAppointment, IOccurrence
    {
        IAppointment IOccurrence.Appointment => this;
        private string _subject;
        private DateTime _start, _end;
        private bool _isAllDay;

        public event PropertyChangedEventHandler PropertyChanged;
        protected virtual void OnPropertyChanged(string name) => PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(name));
        protected bool Set<T>(ref T field, T value, [CallerMemberName] string name = null)
        {
            if (EqualityComparer<T>.Default.Equals(field, value)) return false;
            field = value; OnPropertyChanged(name); return true;
        }

        public string Subject { get => _subject; set => Set(ref _subject, value); }
        public DateTime Start { get => _start; set => Set(ref _start, value); }
        public DateTime End { get => _end; set => Set(ref _end, value); }
        public bool IsAllDayEvent { get => _isAllDay; set => Set(ref _isAllDay, value); }
        public IList<IResource> Resources { get; } = new ObservableCollection<IResource>();
        public Category Category { get; set; }
        public TimeMarker TimeMarker { get; set; }
        public Importance Importance { get; set; }
        public RecurrenceRule RecurrenceRule { get; set; }
        public TimeZoneInfo TimeZone { get; set; }

        public virtual IAppointment Copy() { var a = (AppointmentBase)MemberwiseClone(); return a; }
        public virtual void CopyFrom(IAppointment other)
        {
            Subject = other.Subject; Start = other.Start; End = other.End; IsAllDayEvent = other.IsAllDayEvent;
            Resources.Clear(); foreach (var r in other.Resources) Resources.Add(r);
            if (other is AppointmentBase b) { Category = b.Category; TimeMarker = b.TimeMarker; Importance = b.Importance; RecurrenceRule = b.RecurrenceRule; }
        }
    }

    public class Appointment : AppointmentBase
    {
        private string _body, _location, _url;
        public string Body { get => _body; set => Set(ref _body, value); }
        public string Location { get => _location; set => Set(ref _location, value); }
        public string Url { get => _url; set => Set(ref _url, value); }
        public string UniqueId { get; set; } = Guid.NewGuid().ToString();
        public object CellTag { get; set; }
    }

    /// <summary>
    /// Start and End just pass through to the appointment, so each occurrence spans exactly its
    /// appointment's time. In Telerik, an occurrence of a recurring appointment carries its own
    /// start and end for that repetition.
    /// </summary>
    public class Occurrence : IOccurrence
    {
        public Occurrence(IAppointment appointment) { Appointment = appointment; }
        public IAppointment Appointment { get; }
        public DateTime Start => Appointment.Start;
        public DateTime End => Appointment.End;
    }

    /// <summary>A span of time on some resources (a cell of the schedule).</summary>
    public class Slot : DateSpan
    {
        public Slot() { }
        public Slot(DateTime start, DateTime end) : base(start, end) { }
        public Slot(DateTime start, DateTime end, IEnumerable<IResource> resources) : this(start, end) { foreach (var r in resources) Resources.Add(r); }
        public Slot(IDateSpan span) : this(span.Start, span.End) { }
        public bool IsReadOnly { get; set; }
        public ResourceCollection Resources { get; } = new ResourceCollection();
        public RecurrencePattern RecurrencePattern { get; set; }
        public virtual Slot Copy() { var s = new Slot(); s.CopyFrom(this); return s; }
        public virtual void CopyFrom(Slot other) { Start = other.Start; End = other.End; IsReadOnly = other.IsReadOnly; RecurrencePattern = other.RecurrencePattern; Resources.Clear(); foreach (var r in other.Resources) Resources.Add(r); }
    }

    /// <summary>Destination slot of a drag: the slot and the appointment moved into it.</summary>
    public class DragDropSlot : Slot { public IOccurrence Appointment { get; set; } }

    /// <summary>Payload of an appointment drag: the source collection and the dragged occurrences.</summary>
    public class ScheduleViewDragDropPayload
    {
        public ScheduleViewDragDropPayload(System.Collections.IEnumerable appointmentsSource, IList<IOccurrence> draggedAppointments)
        {
            AppointmentsSource = appointmentsSource; DraggedAppointments = draggedAppointments;
        }
        public System.Collections.IEnumerable AppointmentsSource { get; }
        public IEnumerable<IOccurrence> DraggedAppointments { get; }
    }
}

namespace Telerik.Windows.Controls
{
    using Telerik.Windows.Controls.ScheduleView;

    public class Category
    {
        public Category() { }
        public Category(string categoryName, Brush categoryBrush) { CategoryName = categoryName; CategoryBrush = categoryBrush; DisplayName = categoryName; }
        public string CategoryName { get; set; }
        public string DisplayName { get; set; }
        public Brush CategoryBrush { get; set; }
    }

    public interface IResource
    {
        string ResourceName { get; }
        string ResourceType { get; }
        string DisplayName { get; }
    }

    /// <summary>A resource (person, machine, project) that appointments are booked on.</summary>
    public class Resource : IResource, INotifyPropertyChanged
    {
        public Resource() { }
        public Resource(string resourceName) { ResourceName = resourceName; DisplayName = resourceName; }
        public Resource(string resourceName, string resourceType) : this(resourceName) { ResourceType = resourceType; }
        public string ResourceName { get; set; }
        public string ResourceType { get; set; }
        public string DisplayName { get; set; }
        public event PropertyChangedEventHandler PropertyChanged;
        protected void OnPropertyChanged(string name) => PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(name));
        public override string ToString() => DisplayName ?? ResourceName;
        public override bool Equals(object obj) => obj is IResource r && r.ResourceName == ResourceName && r.ResourceType == ResourceType;
        public override int GetHashCode() => (ResourceName ?? "").GetHashCode() ^ (ResourceType ?? "").GetHashCode();
    }

    public class ResourceCollection : ObservableCollection<object> { }

    public class TimeMarker
    {
        public TimeMarker() { }
        public TimeMarker(string timeMarkerName, Brush timeMarkerBrush) { TimeMarkerName = timeMarkerName; TimeMarkerBrush = timeMarkerBrush; }
        public string TimeMarkerName { get; set; }
        public Brush TimeMarkerBrush { get; set; }
        public static TimeMarker Free { get; } = new TimeMarker("Free", Brushes.White);
        public static TimeMarker Tentative { get; } = new TimeMarker("Tentative", Brushes.LightBlue);
        public static TimeMarker Busy { get; } = new TimeMarker("Busy", Brushes.Blue);
        public static TimeMarker OutOfOffice { get; } = new TimeMarker("OutOfOffice", Brushes.Purple);
    }


    /// <summary>A kind of resource with its resources (shown as rows or columns of a grouped schedule).</summary>
    [System.Windows.Markup.ContentProperty(nameof(Resources))]
    public class ResourceType
    {
        public ResourceType() { }
        public ResourceType(string name) { Name = name; DisplayName = name; }
        public string Name { get; set; }
        public string DisplayName { get; set; }
        public string DisplayMemberPath { get; set; }
        public bool AllowMultipleSelection { get; set; }
        public DataTemplate ItemTemplate { get; set; }
        public ResourceCollection Resources { get; } = new ResourceCollection();
    }

    public class ResourceTypeCollection : ObservableCollection<ResourceType> { }

    /// <summary>State of an appointment drag over the schedule.</summary>
    public class DragDropState
    {
        public IEnumerable<Slot> DestinationSlots { get; set; }
        public System.Collections.IEnumerable SourceAppointmentsSource { get; set; }
        public System.Collections.IEnumerable TargetedAppointmentsSource { get; set; }
        public IEnumerable<IOccurrence> DraggedAppointments { get; set; }
        public IOccurrence Appointment { get; set; }
        public IServiceProvider ServiceProvider { get; set; }
        public bool IsControlPressed { get; set; }
    }

    /// <summary>Drag and drop of appointments: moves the dragged appointments onto the destination slot.</summary>
    public class ScheduleViewDragDropBehavior : Telerik.Windows.DragDrop.Behaviors.DataConverter
    {
        public override object ConvertTo(object data, string format) => data;

        public virtual IEnumerable<IOccurrence> ConvertDraggedData(object data)
            => data is ScheduleViewDragDropPayload p ? p.DraggedAppointments : (data as IEnumerable<IOccurrence>) ?? Enumerable.Empty<IOccurrence>();

        public virtual bool CanDrop(DragDropState state) => state.DestinationSlots != null && state.DestinationSlots.Any(s => !s.IsReadOnly);
        public virtual bool CanStartDrag(DragDropState state) => true;
        public virtual bool CanResize(DragDropState state) => true;

        /// <summary>
        /// Nothing in the stub list starts a drag or calls this method, so it runs only when called
        /// directly. Telerik's schedule invokes its drag-drop behavior when the user drops
        /// appointments. Here every dragged appointment shifts by the gap between the earliest
        /// dragged start and the slot start, which keeps their spacing.
        /// </summary>
        public virtual void Drop(DragDropState state)
        {
            var slot = state.DestinationSlots?.FirstOrDefault();
            var dragged = state.DraggedAppointments?.ToList();
            if (slot == null || dragged == null || dragged.Count == 0) return;
            var offset = slot.Start - dragged.Min(o => o.Start);
            foreach (var a in dragged.Select(o => o.Appointment))
            {
                a.Start += offset; a.End += offset;
                if (slot.Resources.Count > 0) { a.Resources.Clear(); foreach (IResource r in slot.Resources) a.Resources.Add(r); }
            }
        }

        public virtual void DragDropCompleted(DragDropState state) { }
        public virtual void DragDropCanceled(DragDropState state) { }
        public virtual void Resize(DragDropState state) { }
    }
}
