/*
 * Exposes five public events for clusterable icon pins: cluster mouse-out, pin mouse-over,
 * mouse-out, click and double-click. Each event has explicit add and remove accessors that update
 * its own handler field through a lock-free compare-and-swap loop instead of a lock. A subscriber
 * list is never changed in place. Every change builds a new delegate and swaps it in only if the
 * field still holds the delegate it was built from, so subscribers on different threads cannot
 * overwrite each other's changes.
 */
using System;
using System.Threading;
using Calvobex.GoogleMap.FeatureLayers.Events;

namespace Calvobex.GoogleMap.FeatureLayers.Collections
{
    public sealed partial class FeatureLayerCollection
    {
        /// <summary>
        /// Unlike the other four events here, this one passes FeatureClusterMouseEventArgs and
        /// keeps its handlers in clusterMouseOutHandlers.
        /// </summary>
        public event EventHandler<FeatureClusterMouseEventArgs> ClusterableIconPinClusterMouseOut
        {
            add
            {
                // The field is read once, outside the loop. After a failed swap the loop uses the
                // value CompareExchange returned instead of reading the field again.
                EventHandler<FeatureClusterMouseEventArgs> current = clusterMouseOutHandlers;
                EventHandler<FeatureClusterMouseEventArgs> original;
                do
                {
                    original = current;
                    // Delegate.Combine returns a new multicast delegate and leaves original
                    // untouched. A null value yields original itself, so the swap writes back the
                    // same reference. Adding the same handler twice puts it in the list twice.
                    EventHandler<FeatureClusterMouseEventArgs> updated = (EventHandler<FeatureClusterMouseEventArgs>)Delegate.Combine(original, value);
                    // CompareExchange writes updated only if the field still equals original, and
                    // it returns what the field held either way. Example: threads adding A and B
                    // both read null. A's swap succeeds; B's swap returns A, so B loops, combines
                    // A with B and swaps that in.
                    current = Interlocked.CompareExchange(ref clusterMouseOutHandlers, updated, original);
                }
                while (!ReferenceEquals(current, original));
            }
            // Removal uses the same retry loop as add, so a concurrent add is not lost by a remove
            // that was built on an older list.
            remove
            {
                EventHandler<FeatureClusterMouseEventArgs> current = clusterMouseOutHandlers;
                EventHandler<FeatureClusterMouseEventArgs> original;
                do
                {
                    original = current;
                    // Delegate.Remove drops the last occurrence of value's invocation list. If
                    // value is absent or null, original comes back unchanged, and removing the
                    // only handler yields null.
                    EventHandler<FeatureClusterMouseEventArgs> updated = (EventHandler<FeatureClusterMouseEventArgs>)Delegate.Remove(original, value);
                    current = Interlocked.CompareExchange(ref clusterMouseOutHandlers, updated, original);
                }
                while (!ReferenceEquals(current, original));
            }
        }

        /// <summary>
        /// Same accessor pattern as above, backed by FeatureMouseHandler15.
        /// </summary>
        public event EventHandler<FeatureMouseEventArgs> ClusterableIconPinMouseOver
        {
            add
            {
                EventHandler<FeatureMouseEventArgs> current = FeatureMouseHandler15;
                EventHandler<FeatureMouseEventArgs> original;
                do
                {
                    original = current;
                    EventHandler<FeatureMouseEventArgs> updated = (EventHandler<FeatureMouseEventArgs>)Delegate.Combine(original, value);
                    current = Interlocked.CompareExchange(ref FeatureMouseHandler15, updated, original);
                }
                while (!ReferenceEquals(current, original));
            }
            remove
            {
                EventHandler<FeatureMouseEventArgs> current = FeatureMouseHandler15;
                EventHandler<FeatureMouseEventArgs> original;
                do
                {
                    original = current;
                    EventHandler<FeatureMouseEventArgs> updated = (EventHandler<FeatureMouseEventArgs>)Delegate.Remove(original, value);
                    current = Interlocked.CompareExchange(ref FeatureMouseHandler15, updated, original);
                }
                while (!ReferenceEquals(current, original));
            }
        }

        /// <summary>
        /// Backed by FeatureMouseHandler16, a list kept separate from the mouse-over one, so
        /// subscribing to one event does not subscribe to the other.
        /// </summary>
        public event EventHandler<FeatureMouseEventArgs> ClusterableIconPinMouseOut
        {
            add
            {
                EventHandler<FeatureMouseEventArgs> current = FeatureMouseHandler16;
                EventHandler<FeatureMouseEventArgs> original;
                do
                {
                    original = current;
                    EventHandler<FeatureMouseEventArgs> updated = (EventHandler<FeatureMouseEventArgs>)Delegate.Combine(original, value);
                    current = Interlocked.CompareExchange(ref FeatureMouseHandler16, updated, original);
                }
                while (!ReferenceEquals(current, original));
            }
            remove
            {
                EventHandler<FeatureMouseEventArgs> current = FeatureMouseHandler16;
                EventHandler<FeatureMouseEventArgs> original;
                do
                {
                    original = current;
                    EventHandler<FeatureMouseEventArgs> updated = (EventHandler<FeatureMouseEventArgs>)Delegate.Remove(original, value);
                    current = Interlocked.CompareExchange(ref FeatureMouseHandler16, updated, original);
                }
                while (!ReferenceEquals(current, original));
            }
        }

        /// <summary>
        /// Click handlers live in featureMouseClickEvent104 and receive FeatureMouseClickEventArgs.
        /// Only the field and the argument type differ from the other loops.
        /// </summary>
        public event EventHandler<FeatureMouseClickEventArgs> ClusterableIconPinMouseClick
        {
            add
            {
                EventHandler<FeatureMouseClickEventArgs> current = featureMouseClickEvent104;
                EventHandler<FeatureMouseClickEventArgs> original;
                do
                {
                    original = current;
                    EventHandler<FeatureMouseClickEventArgs> updated = (EventHandler<FeatureMouseClickEventArgs>)Delegate.Combine(original, value);
                    current = Interlocked.CompareExchange(ref featureMouseClickEvent104, updated, original);
                }
                while (!ReferenceEquals(current, original));
            }
            remove
            {
                EventHandler<FeatureMouseClickEventArgs> current = featureMouseClickEvent104;
                EventHandler<FeatureMouseClickEventArgs> original;
                do
                {
                    original = current;
                    EventHandler<FeatureMouseClickEventArgs> updated = (EventHandler<FeatureMouseClickEventArgs>)Delegate.Remove(original, value);
                    current = Interlocked.CompareExchange(ref featureMouseClickEvent104, updated, original);
                }
                while (!ReferenceEquals(current, original));
            }
        }

        /// <summary>
        /// Double-click subscribers are kept in featureMouseDoubleClickEvent105, apart from the
        /// single-click list, so subscribing to one does not subscribe to the other.
        /// </summary>
        public event EventHandler<FeatureMouseDoubleClickEventArgs> ClusterableIconPinMouseDoubleClick
        {
            add
            {
                EventHandler<FeatureMouseDoubleClickEventArgs> current = featureMouseDoubleClickEvent105;
                EventHandler<FeatureMouseDoubleClickEventArgs> original;
                do
                {
                    original = current;
                    EventHandler<FeatureMouseDoubleClickEventArgs> updated = (EventHandler<FeatureMouseDoubleClickEventArgs>)Delegate.Combine(original, value);
                    current = Interlocked.CompareExchange(ref featureMouseDoubleClickEvent105, updated, original);
                }
                while (!ReferenceEquals(current, original));
            }
            remove
            {
                EventHandler<FeatureMouseDoubleClickEventArgs> current = featureMouseDoubleClickEvent105;
                EventHandler<FeatureMouseDoubleClickEventArgs> original;
                do
                {
                    original = current;
                    EventHandler<FeatureMouseDoubleClickEventArgs> updated = (EventHandler<FeatureMouseDoubleClickEventArgs>)Delegate.Remove(original, value);
                    // CompareExchange compares references, so the exit test does too. The loop
                    // ends only when this thread's swap was the one that landed. Delegate value
                    // equality could match a different list that merely holds the same handlers.
                    current = Interlocked.CompareExchange(ref featureMouseDoubleClickEvent105, updated, original);
                }
                while (!ReferenceEquals(current, original));
            }
        }
    }
}
