// Stand-in for the commercial Telerik UI for WPF library (assembly Telerik.Windows.Controls): plain WPF/.NET code, called members only.
// Drag and drop on top of System.Windows.DragDrop: DragInitialize is raised when the mouse moves with the left button down
// on an element with AllowDrag; the data the handler sets is dragged with DoDragDrop; the WPF drag events reach the
// handlers added here with Telerik's event arguments.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using Telerik.Windows.DragDrop.Behaviors;

namespace Telerik.Windows.DragDrop
{
    public class DragInitializeEventArgs : RadRoutedEventArgs
    {
        public DragInitializeEventArgs(RoutedEvent routedEvent, object source) : base(routedEvent, source) { }
        public DragDropEffects AllowedEffects { get; set; }
        public object Data { get; set; }
        /// <summary>
        /// DragVisual and DragVisualOffset are only carried on the arguments, and this stub draws
        /// nothing during the drag, unlike Telerik, which shows the drag visual next to the cursor.
        /// </summary>
        public object DragVisual { get; set; }
        public Point DragVisualOffset { get; set; }
        public Point RelativeStartPoint { get; internal set; }
        public bool Cancel { get; set; }
    }

    public class DragEventArgs : RadRoutedEventArgs
    {
        internal DragEventArgs(System.Windows.DragEventArgs inner) : base(inner.RoutedEvent, inner.OriginalSource) { Inner = inner; }
        internal System.Windows.DragEventArgs Inner { get; }
        public object Data => Inner.Data;
        public DragDropEffects Effects { get => Inner.Effects; set => Inner.Effects = value; }
        public DragDropEffects AllowedEffects => Inner.AllowedEffects;
        public DragDropKeyStates KeyStates => Inner.KeyStates;
        public Point GetPosition(IInputElement relativeTo) => Inner.GetPosition(relativeTo);
    }

    public class GiveFeedbackEventArgs : RadRoutedEventArgs
    {
        internal GiveFeedbackEventArgs(System.Windows.GiveFeedbackEventArgs inner) : base(inner.RoutedEvent, inner.OriginalSource) { Inner = inner; }
        internal System.Windows.GiveFeedbackEventArgs Inner { get; }
        public DragDropEffects Effects => Inner.Effects;
        public void SetCursor(Cursor cursor)
        {
            Mouse.SetCursor(cursor);
            Inner.UseDefaultCursors = false;
            Inner.Handled = true;
        }
    }

    public class DragDropCompletedEventArgs : RadRoutedEventArgs
    {
        public DragDropCompletedEventArgs(RoutedEvent routedEvent, object source, object data, DragDropEffects effects) : base(routedEvent, source)
        {
            Data = data;
            Effects = effects;
        }
        public object Data { get; }
        public DragDropEffects Effects { get; }
    }

    public delegate void DragInitializeEventHandler(object sender, DragInitializeEventArgs e);
    public delegate void DragEventHandler(object sender, DragEventArgs e);
    public delegate void GiveFeedbackEventHandler(object sender, GiveFeedbackEventArgs e);
    public delegate void DragDropCompletedEventHandler(object sender, DragDropCompletedEventArgs e);

    /// <summary>Content shown while dragging (kept for the handlers; the WPF cursor shows the drag).</summary>
    public class DragVisual : ContentControl { }

    public static class DragDropManager
    {
        public static readonly RoutedEvent DragInitializeEvent = EventManager.RegisterRoutedEvent("DragInitialize", RoutingStrategy.Bubble, typeof(DragInitializeEventHandler), typeof(DragDropManager));
        public static readonly RoutedEvent DragDropCompletedEvent = EventManager.RegisterRoutedEvent("DragDropCompleted", RoutingStrategy.Bubble, typeof(DragDropCompletedEventHandler), typeof(DragDropManager));

        public static readonly DependencyProperty AllowDragProperty = DependencyProperty.RegisterAttached("AllowDrag", typeof(bool), typeof(DragDropManager),
            new PropertyMetadata(false, OnAllowDragChanged));
        public static bool GetAllowDrag(DependencyObject d) => (bool)d.GetValue(AllowDragProperty);
        public static void SetAllowDrag(DependencyObject d, bool value) => d.SetValue(AllowDragProperty, value);

        /// <summary>
        /// AllowCapturedDrag only hooks the same preview mouse handlers as AllowDrag. This stub has
        /// no separate handling for elements that capture the mouse, such as buttons, which is what
        /// the Telerik property is for.
        /// </summary>
        public static readonly DependencyProperty AllowCapturedDragProperty = DependencyProperty.RegisterAttached("AllowCapturedDrag", typeof(bool), typeof(DragDropManager),
            new PropertyMetadata(false, OnAllowDragChanged));
        public static bool GetAllowCapturedDrag(DependencyObject d) => (bool)d.GetValue(AllowCapturedDragProperty);
        public static void SetAllowCapturedDrag(DependencyObject d, bool value) => d.SetValue(AllowCapturedDragProperty, value);

        private static readonly DependencyProperty StartPointProperty = DependencyProperty.RegisterAttached("StartPoint", typeof(Point?), typeof(DragDropManager));

        private static void OnAllowDragChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            if (!(d is UIElement el)) return;
            el.PreviewMouseLeftButtonDown -= OnMouseDown;
            el.PreviewMouseMove -= OnMouseMove;
            if ((bool)e.NewValue)
            {
                el.PreviewMouseLeftButtonDown += OnMouseDown;
                el.PreviewMouseMove += OnMouseMove;
            }
        }

        private static void OnMouseDown(object sender, MouseButtonEventArgs e)
            => ((UIElement)sender).SetValue(StartPointProperty, e.GetPosition((IInputElement)sender));

        private static void OnMouseMove(object sender, MouseEventArgs e)
        {
            var el = (UIElement)sender;
            var start = (Point?)el.GetValue(StartPointProperty);
            if (start == null || e.LeftButton != MouseButtonState.Pressed) return;
            var delta = e.GetPosition(el) - start.Value;
            if (Math.Abs(delta.X) < SystemParameters.MinimumHorizontalDragDistance && Math.Abs(delta.Y) < SystemParameters.MinimumVerticalDragDistance) return;
            el.ClearValue(StartPointProperty);
            var source = e.OriginalSource as DependencyObject ?? el;
            var init = new DragInitializeEventArgs(DragInitializeEvent, source) { RelativeStartPoint = start.Value };
            (source as UIElement ?? el).RaiseEvent(init);
            if (init.Cancel || init.Data == null) return;
            var effects = System.Windows.DragDrop.DoDragDrop(el, init.Data, init.AllowedEffects);
            (source as UIElement ?? el).RaiseEvent(new DragDropCompletedEventArgs(DragDropCompletedEvent, source, init.Data, effects));
        }

        // the WPF handler made for each Telerik handler, so that Remove finds it again
        private static readonly ConditionalWeakTable<Delegate, Delegate> Wrappers = new ConditionalWeakTable<Delegate, Delegate>();

        private static Delegate Wrap<T>(Delegate handler, Func<Delegate, T> make) where T : class
            => Wrappers.GetValue(handler, h => (Delegate)(object)make(h));

        public static void AddDragInitializeHandler(DependencyObject target, DragInitializeEventHandler handler) => ((UIElement)target).AddHandler(DragInitializeEvent, handler);
        public static void RemoveDragInitializeHandler(DependencyObject target, DragInitializeEventHandler handler) => ((UIElement)target).RemoveHandler(DragInitializeEvent, handler);
        public static void AddDragDropCompletedHandler(DependencyObject target, DragDropCompletedEventHandler handler) => ((UIElement)target).AddHandler(DragDropCompletedEvent, handler);
        public static void RemoveDragDropCompletedHandler(DependencyObject target, DragDropCompletedEventHandler handler) => ((UIElement)target).RemoveHandler(DragDropCompletedEvent, handler);

        private static System.Windows.DragEventHandler DragWrapper(DragEventHandler handler)
            => (System.Windows.DragEventHandler)Wrap(handler, h => new System.Windows.DragEventHandler((s, e) =>
            {
                var args = new DragEventArgs(e) { Handled = e.Handled };
                ((DragEventHandler)h)(s, args);
                e.Handled = args.Handled;
            }));

        public static void AddDropHandler(DependencyObject target, DragEventHandler handler) => ((UIElement)target).AddHandler(System.Windows.DragDrop.DropEvent, DragWrapper(handler));
        public static void RemoveDropHandler(DependencyObject target, DragEventHandler handler) => ((UIElement)target).RemoveHandler(System.Windows.DragDrop.DropEvent, DragWrapper(handler));
        public static void AddDragOverHandler(DependencyObject target, DragEventHandler handler) => ((UIElement)target).AddHandler(System.Windows.DragDrop.DragOverEvent, DragWrapper(handler));
        public static void RemoveDragOverHandler(DependencyObject target, DragEventHandler handler) => ((UIElement)target).RemoveHandler(System.Windows.DragDrop.DragOverEvent, DragWrapper(handler));
        public static void AddDragEnterHandler(DependencyObject target, DragEventHandler handler) => ((UIElement)target).AddHandler(System.Windows.DragDrop.DragEnterEvent, DragWrapper(handler));
        public static void RemoveDragEnterHandler(DependencyObject target, DragEventHandler handler) => ((UIElement)target).RemoveHandler(System.Windows.DragDrop.DragEnterEvent, DragWrapper(handler));
        public static void AddDragLeaveHandler(DependencyObject target, DragEventHandler handler) => ((UIElement)target).AddHandler(System.Windows.DragDrop.DragLeaveEvent, DragWrapper(handler));
        public static void RemoveDragLeaveHandler(DependencyObject target, DragEventHandler handler) => ((UIElement)target).RemoveHandler(System.Windows.DragDrop.DragLeaveEvent, DragWrapper(handler));

        private static System.Windows.GiveFeedbackEventHandler FeedbackWrapper(GiveFeedbackEventHandler handler)
            => (System.Windows.GiveFeedbackEventHandler)Wrap(handler, h => new System.Windows.GiveFeedbackEventHandler((s, e) => ((GiveFeedbackEventHandler)h)(s, new GiveFeedbackEventArgs(e))));

        public static void AddGiveFeedbackHandler(DependencyObject target, GiveFeedbackEventHandler handler) => ((UIElement)target).AddHandler(System.Windows.DragDrop.GiveFeedbackEvent, FeedbackWrapper(handler));
        public static void RemoveGiveFeedbackHandler(DependencyObject target, GiveFeedbackEventHandler handler) => ((UIElement)target).RemoveHandler(System.Windows.DragDrop.GiveFeedbackEvent, FeedbackWrapper(handler));
    }

    /// <summary>Makes drag payloads and reads data back from dragged data objects.</summary>
    public static class DragDropPayloadManager
    {
        public static IDragPayload GeneratePayload(DataConverter converter) => new DragPayload(converter);

        /// <summary>The data stored under <paramref name="format"/>, else what the payload's converter makes of it.</summary>
        public static object GetDataFromObject(object data, string format)
        {
            if (data is DragPayload payload) return payload.GetData(format);
            if (data is IDataObject dataObject)
            {
                if (dataObject.GetDataPresent(format)) return dataObject.GetData(format);
                foreach (var f in dataObject.GetFormats())
                    if (dataObject.GetData(f) is DragPayload inner) return inner.GetData(format);
            }
            return null;
        }
    }

    /// <summary>Data object of a drag: values by format, converted on request by its converter.</summary>
    internal class DragPayload : IDragPayload
    {
        private readonly DataConverter _converter;
        private readonly Dictionary<string, object> _data = new Dictionary<string, object>();
        public DragPayload(DataConverter converter) { _converter = converter; }

        public object GetData(string format)
        {
            if (_data.TryGetValue(format, out var value)) return value;
            if (_converter != null && _converter.GetConvertToFormats().Contains(format))
                foreach (var stored in _data.Values)
                {
                    var converted = _converter.ConvertTo(stored, format);
                    if (converted != null) return converted;
                }
            return null;
        }

        public object GetData(Type format) => GetData(format.FullName);
        public object GetData(string format, bool autoConvert) => GetData(format);
        public bool GetDataPresent(string format) => GetData(format) != null;
        public bool GetDataPresent(Type format) => GetDataPresent(format.FullName);
        public bool GetDataPresent(string format, bool autoConvert) => GetDataPresent(format);
        public string[] GetFormats() => _data.Keys.ToArray();
        public string[] GetFormats(bool autoConvert) => GetFormats();
        public void SetData(object data) => SetData(data.GetType().FullName, data);
        public void SetData(string format, object data) => _data[format] = data;
        public void SetData(Type format, object data) => SetData(format.FullName, data);
        public void SetData(string format, object data, bool autoConvert) => SetData(format, data);
    }
}

namespace Telerik.Windows.DragDrop.Behaviors
{
    public interface IDragPayload : IDataObject
    {
    }

    /// <summary>Drag and drop settings of a list box (AllowReorder: items may be moved within the list).</summary>
    public class ListBoxDragDropBehavior
    {
        public bool AllowReorder { get; set; }
    }

    /// <summary>Converts dragged data into other formats.</summary>
    public abstract class DataConverter
    {
        public virtual string[] GetConvertToFormats() => new string[0];
        public abstract object ConvertTo(object data, string format);
    }

    /// <summary>Reads typed data from a drag data object.</summary>
    public static class DataObjectHelper
    {
        public static bool GetDataPresent(object data, Type format, bool autoConvert) => GetData(data, format, autoConvert) != null;

        public static object GetData(object data, Type format, bool autoConvert)
        {
            if (data is IDataObject dataObject)
                return dataObject.GetDataPresent(format.FullName) ? dataObject.GetData(format.FullName) : dataObject.GetData(format);
            return format.IsInstanceOfType(data) ? data : null;
        }

        public static bool GetDataPresent(object data, string format, bool autoConvert) => GetData(data, format, autoConvert) != null;

        public static object GetData(object data, string format, bool autoConvert)
            => data is IDataObject dataObject && dataObject.GetDataPresent(format) ? dataObject.GetData(format) : null;
    }
}
