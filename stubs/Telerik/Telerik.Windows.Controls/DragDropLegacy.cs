// Stand-in for the commercial Telerik UI for WPF library (the older RadDragAndDropManager, namespace Telerik.Windows.Controls.DragDrop):
// plain WPF code, called members only. A drag starts on an element with AllowDrag; the source is asked (DragQuery), then each target
// under the mouse with AllowDrop (DropQuery); a drop raises DropInfo on the target and DragInfo on the source.
using System;
using System.Runtime.CompilerServices;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;

namespace Telerik.Windows.Controls.DragDrop
{
    public enum DragStatus { None, DragQuery, DragInProgress, DragComplete, DragCancel, DropDestinationQuery, DropSourceQuery, DropPossible, DropImpossible, DropComplete, DropCancel, QueryContinueDrag }
    public enum DragExecutionMode { Legacy, Native, Integrated }

    public class DragDropOptions
    {
        public FrameworkElement Source { get; internal set; }
        public FrameworkElement Destination { get; internal set; }
        public object Payload { get; set; }
        /// <summary>
        /// DragCue is only stored in this stub and is never shown during the drag, while the
        /// Telerik manager displays it as the drag visual.
        /// </summary>
        public object DragCue { get; set; }
        public DragStatus Status { get; internal set; }
    }

    public class DragDropEventArgs : RadRoutedEventArgs
    {
        internal DragDropEventArgs(RoutedEvent e, object source, DragDropOptions options) : base(e, source) { Options = options; }
        public DragDropOptions Options { get; }
    }

    public class DragDropQueryEventArgs : DragDropEventArgs
    {
        internal DragDropQueryEventArgs(RoutedEvent e, object source, DragDropOptions options) : base(e, source, options) { }
        public bool? QueryResult { get; set; }
    }

    public class DragVisualCue : ContentControl { }

    public static class RadDragAndDropManager
    {
        public static readonly RoutedEvent DragQueryEvent = EventManager.RegisterRoutedEvent("DragQuery", RoutingStrategy.Bubble, typeof(EventHandler<DragDropQueryEventArgs>), typeof(RadDragAndDropManager));
        public static readonly RoutedEvent DragInfoEvent = EventManager.RegisterRoutedEvent("DragInfo", RoutingStrategy.Bubble, typeof(EventHandler<DragDropEventArgs>), typeof(RadDragAndDropManager));
        public static readonly RoutedEvent DropQueryEvent = EventManager.RegisterRoutedEvent("DropQuery", RoutingStrategy.Bubble, typeof(EventHandler<DragDropQueryEventArgs>), typeof(RadDragAndDropManager));
        public static readonly RoutedEvent DropInfoEvent = EventManager.RegisterRoutedEvent("DropInfo", RoutingStrategy.Bubble, typeof(EventHandler<DragDropEventArgs>), typeof(RadDragAndDropManager));

        /// <summary>
        /// Both settings are only stored: this stub never reads them and always drags through
        /// native WPF DoDragDrop, while the Telerik manager uses them to choose between its own
        /// mouse-driven drag and native drag.
        /// </summary>
        public static bool EnableNativeDrag { get; set; }
        public static DragExecutionMode ExecutionMode { get; set; }
        public static DragVisualCue GenerateVisualCue() => new DragVisualCue();
        public static DragVisualCue GenerateVisualCue(FrameworkElement source) => new DragVisualCue { Content = source?.DataContext };

        public static void AddDragQueryHandler(DependencyObject target, EventHandler<DragDropQueryEventArgs> handler) => ((UIElement)target).AddHandler(DragQueryEvent, handler);
        public static void AddDragInfoHandler(DependencyObject target, EventHandler<DragDropEventArgs> handler) => ((UIElement)target).AddHandler(DragInfoEvent, handler);
        public static void AddDropQueryHandler(DependencyObject target, EventHandler<DragDropQueryEventArgs> handler) => ((UIElement)target).AddHandler(DropQueryEvent, handler);
        public static void AddDropInfoHandler(DependencyObject target, EventHandler<DragDropEventArgs> handler) => ((UIElement)target).AddHandler(DropInfoEvent, handler);
        public static void RemoveDragQueryHandler(DependencyObject target, EventHandler<DragDropQueryEventArgs> handler) => ((UIElement)target).RemoveHandler(DragQueryEvent, handler);
        public static void RemoveDragInfoHandler(DependencyObject target, EventHandler<DragDropEventArgs> handler) => ((UIElement)target).RemoveHandler(DragInfoEvent, handler);
        public static void RemoveDropQueryHandler(DependencyObject target, EventHandler<DragDropQueryEventArgs> handler) => ((UIElement)target).RemoveHandler(DropQueryEvent, handler);
        public static void RemoveDropInfoHandler(DependencyObject target, EventHandler<DragDropEventArgs> handler) => ((UIElement)target).RemoveHandler(DropInfoEvent, handler);

        public static readonly DependencyProperty AllowDragProperty = DependencyProperty.RegisterAttached("AllowDrag", typeof(bool), typeof(RadDragAndDropManager),
            new PropertyMetadata(false, (d, e) =>
            {
                if (!(d is FrameworkElement fe)) return;
                fe.PreviewMouseMove -= OnMouseMove;
                if ((bool)e.NewValue) fe.PreviewMouseMove += OnMouseMove;
            }));
        public static bool GetAllowDrag(DependencyObject d) => (bool)d.GetValue(AllowDragProperty);
        public static void SetAllowDrag(DependencyObject d, bool value) => d.SetValue(AllowDragProperty, value);

        public static readonly DependencyProperty AllowDropProperty = DependencyProperty.RegisterAttached("AllowDrop", typeof(bool), typeof(RadDragAndDropManager),
            new PropertyMetadata(false, (d, e) =>
            {
                if (!(d is FrameworkElement fe)) return;
                fe.AllowDrop = (bool)e.NewValue;
                fe.DragOver -= OnDragOver; fe.Drop -= OnDrop;
                if ((bool)e.NewValue) { fe.DragOver += OnDragOver; fe.Drop += OnDrop; }
            }));
        public static bool GetAllowDrop(DependencyObject d) => (bool)d.GetValue(AllowDropProperty);
        public static void SetAllowDrop(DependencyObject d, bool value) => d.SetValue(AllowDropProperty, value);

        private static DragDropOptions _current;

        private static void OnMouseMove(object sender, MouseEventArgs e)
        {
            if (e.LeftButton != MouseButtonState.Pressed || _current != null) return;
            var source = (FrameworkElement)sender;
            var options = new DragDropOptions { Source = source, Status = DragStatus.DragQuery };
            var query = new DragDropQueryEventArgs(DragQueryEvent, source, options);
            source.RaiseEvent(query);
            if (query.QueryResult != true) return;
            _current = options;
            try
            {
                options.Status = DragStatus.DragInProgress;
                var effects = System.Windows.DragDrop.DoDragDrop(source, new DataObject(typeof(DragDropOptions), options), DragDropEffects.All);
                options.Status = effects == DragDropEffects.None ? DragStatus.DragCancel : DragStatus.DragComplete;
                source.RaiseEvent(new DragDropEventArgs(DragInfoEvent, source, options));
            }
            finally { _current = null; }
        }

        /// <summary>
        /// Only the target is asked here, on each DragOver. The Telerik manager also queries the
        /// source with status DropSourceQuery before a drop is allowed. It also raises DragInfo and
        /// DropInfo while the mouse moves, with statuses such as DragInProgress, DropPossible or
        /// DropImpossible. This stub raises neither, so handlers see DragInfo only once at the end
        /// and DropInfo only on the drop.
        /// </summary>
        private static void OnDragOver(object sender, DragEventArgs e)
        {
            if (!(e.Data.GetData(typeof(DragDropOptions)) is DragDropOptions options)) return;
            options.Destination = (FrameworkElement)sender;
            options.Status = DragStatus.DropDestinationQuery;
            var query = new DragDropQueryEventArgs(DropQueryEvent, sender, options);
            options.Destination.RaiseEvent(query);
            e.Effects = query.QueryResult == true ? DragDropEffects.Move : DragDropEffects.None;
            e.Handled = true;
        }

        private static void OnDrop(object sender, DragEventArgs e)
        {
            if (!(e.Data.GetData(typeof(DragDropOptions)) is DragDropOptions options)) return;
            options.Destination = (FrameworkElement)sender;
            options.Status = DragStatus.DropComplete;
            options.Destination.RaiseEvent(new DragDropEventArgs(DropInfoEvent, sender, options));
            e.Handled = true;
        }
    }
}
