/*
 * Exposes five ball-pin mouse and drag events on the feature layer collection, each stored in its
 * own private delegate field. Every add and remove accessor uses the same lock-free pattern: it
 * reads the field, builds a new combined or reduced delegate, and publishes it with a
 * compare-and-swap. If another thread changed the field in the meantime, the accessor retries with
 * the newer value. Subscriptions from several threads therefore all survive without a lock.
 */
using Calvobex.GoogleMap.FeatureLayers.Events;
using System;
using System.Collections.Generic;
using System.Threading;

namespace Calvobex.GoogleMap.FeatureLayers.Collections
{
    public sealed partial class FeatureLayerCollection
    {
        /// <summary>
        /// Raised through the handler list in FeatureMouseHandler29; the accessors only maintain
        /// that list.
        /// </summary>
        public event EventHandler<FeatureMouseEventArgs> BallPinMouseOver
        {
            add
            {
                // Snapshot of the current list; it may be null when nobody is subscribed.
                EventHandler<FeatureMouseEventArgs> current = FeatureMouseHandler29;
                EventHandler<FeatureMouseEventArgs> previous;
                do
                {
                    previous = current;
                    // Delegate.Combine returns a new delegate and leaves previous unchanged. A
                    // null previous yields value itself, and a null value yields previous. Adding
                    // the same handler twice lists it twice, so it runs twice. The cast is needed
                    // because Combine returns the untyped Delegate.
                    EventHandler<FeatureMouseEventArgs> combined = (EventHandler<FeatureMouseEventArgs>)Delegate.Combine(previous, value);
                    // CompareExchange stores combined only if the field still equals previous, and
                    // it always returns what the field held before. Example: threads A and B both
                    // read null. B stores its handler first, so A's exchange returns B's handler,
                    // not null. A then loops and stores B+A instead of overwriting B.
                    current = Interlocked.CompareExchange(ref FeatureMouseHandler29, combined, previous);
                }
                while (current != previous);
            }
            remove
            {
                // Same retry pattern as add, so a concurrent add is not lost by a remove.
                EventHandler<FeatureMouseEventArgs> current = FeatureMouseHandler29;
                EventHandler<FeatureMouseEventArgs> previous;
                do
                {
                    previous = current;
                    // Delegate.Remove drops the last occurrence of value from the invocation list.
                    // If value is absent, previous comes back unchanged, and removing the only
                    // handler gives null.
                    EventHandler<FeatureMouseEventArgs> reduced = (EventHandler<FeatureMouseEventArgs>)Delegate.Remove(previous, value);
                    // Retries while another thread has replaced the list since it was read.
                    current = Interlocked.CompareExchange(ref FeatureMouseHandler29, reduced, previous);
                }
                while (current != previous);
            }
        }

        /// <summary>
        /// Same compare-and-swap accessors as BallPinMouseOver, but backed by
        /// FeatureMouseHandler30, so the two events keep separate subscriber lists.
        /// </summary>
        public event EventHandler<FeatureMouseEventArgs> BallPinMouseOut
        {
            add
            {
                EventHandler<FeatureMouseEventArgs> current = FeatureMouseHandler30;
                EventHandler<FeatureMouseEventArgs> previous;
                do
                {
                    previous = current;
                    EventHandler<FeatureMouseEventArgs> combined = (EventHandler<FeatureMouseEventArgs>)Delegate.Combine(previous, value);
                    current = Interlocked.CompareExchange(ref FeatureMouseHandler30, combined, previous);
                }
                while (current != previous);
            }
            remove
            {
                EventHandler<FeatureMouseEventArgs> current = FeatureMouseHandler30;
                EventHandler<FeatureMouseEventArgs> previous;
                do
                {
                    previous = current;
                    EventHandler<FeatureMouseEventArgs> reduced = (EventHandler<FeatureMouseEventArgs>)Delegate.Remove(previous, value);
                    current = Interlocked.CompareExchange(ref FeatureMouseHandler30, reduced, previous);
                }
                while (current != previous);
            }
        }

        /// <summary>
        /// Uses the click-specific argument type, so its handlers live in featureMouseClickEvent168
        /// rather than in either mouse field.
        /// </summary>
        public event EventHandler<FeatureMouseClickEventArgs> BallPinMouseClick
        {
            add
            {
                EventHandler<FeatureMouseClickEventArgs> current = featureMouseClickEvent168;
                EventHandler<FeatureMouseClickEventArgs> previous;
                do
                {
                    previous = current;
                    EventHandler<FeatureMouseClickEventArgs> combined = (EventHandler<FeatureMouseClickEventArgs>)Delegate.Combine(previous, value);
                    current = Interlocked.CompareExchange(ref featureMouseClickEvent168, combined, previous);
                }
                while (current != previous);
            }
            // Removal retries until the reduced list is stored over the exact list it was computed
            // from.
            remove
            {
                EventHandler<FeatureMouseClickEventArgs> current = featureMouseClickEvent168;
                EventHandler<FeatureMouseClickEventArgs> previous;
                do
                {
                    previous = current;
                    EventHandler<FeatureMouseClickEventArgs> reduced = (EventHandler<FeatureMouseClickEventArgs>)Delegate.Remove(previous, value);
                    current = Interlocked.CompareExchange(ref featureMouseClickEvent168, reduced, previous);
                }
                while (current != previous);
            }
        }

        /// <summary>
        /// Double-click subscriptions are kept in featureMouseDoubleClickEvent169, apart from
        /// single clicks.
        /// </summary>
        public event EventHandler<FeatureMouseDoubleClickEventArgs> BallPinMouseDoubleClick
        {
            add
            {
                EventHandler<FeatureMouseDoubleClickEventArgs> current = featureMouseDoubleClickEvent169;
                EventHandler<FeatureMouseDoubleClickEventArgs> previous;
                do
                {
                    previous = current;
                    EventHandler<FeatureMouseDoubleClickEventArgs> combined = (EventHandler<FeatureMouseDoubleClickEventArgs>)Delegate.Combine(previous, value);
                    current = Interlocked.CompareExchange(ref featureMouseDoubleClickEvent169, combined, previous);
                }
                while (current != previous);
            }
            remove
            {
                EventHandler<FeatureMouseDoubleClickEventArgs> current = featureMouseDoubleClickEvent169;
                EventHandler<FeatureMouseDoubleClickEventArgs> previous;
                do
                {
                    previous = current;
                    EventHandler<FeatureMouseDoubleClickEventArgs> reduced = (EventHandler<FeatureMouseDoubleClickEventArgs>)Delegate.Remove(previous, value);
                    current = Interlocked.CompareExchange(ref featureMouseDoubleClickEvent169, reduced, previous);
                }
                while (current != previous);
            }
        }

        /// <summary>
        /// Drag-start subscriptions use FeatureDragEventArgs and the field dragStartHandler5, with
        /// the same lock-free update.
        /// </summary>
        public event EventHandler<FeatureDragEventArgs> BallPinDragStart
        {
            add
            {
                EventHandler<FeatureDragEventArgs> current = dragStartHandler5;
                EventHandler<FeatureDragEventArgs> previous;
                do
                {
                    previous = current;
                    EventHandler<FeatureDragEventArgs> combined = (EventHandler<FeatureDragEventArgs>)Delegate.Combine(previous, value);
                    current = Interlocked.CompareExchange(ref dragStartHandler5, combined, previous);
                }
                while (current != previous);
            }
            remove
            {
                EventHandler<FeatureDragEventArgs> current = dragStartHandler5;
                EventHandler<FeatureDragEventArgs> previous;
                do
                {
                    previous = current;
                    EventHandler<FeatureDragEventArgs> reduced = (EventHandler<FeatureDragEventArgs>)Delegate.Remove(previous, value);
                    // The loop ends only when the returned value matches the snapshot, which
                    // proves this thread's write took effect.
                    current = Interlocked.CompareExchange(ref dragStartHandler5, reduced, previous);
                }
                while (current != previous);
            }
        }

    }
}
