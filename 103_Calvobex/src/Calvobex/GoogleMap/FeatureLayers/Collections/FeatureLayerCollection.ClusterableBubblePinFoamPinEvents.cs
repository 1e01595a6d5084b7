/*
 * Exposes five events of FeatureLayerCollection: a drag-end event for clusterable bubble pins, and
 * mouse-over, mouse-out, click and double-click events for foam pins. Each event keeps its
 * subscribers in its own delegate field, and its add and remove accessors update that field
 * without a lock. Each accessor takes a snapshot of the field, builds a new combined or reduced
 * delegate from it, and publishes it with Interlocked.CompareExchange, retrying whenever another
 * thread changed the field in between. Because delegates are immutable, a reader of the field sees
 * either the old or the new invocation list, never a half-built one.
 */
using System;
using System.Collections.Generic;
using System.Threading;
using Calvobex.GoogleMap.FeatureLayers.Events;
using Calvobex.GoogleMap.FeatureLayers.MarkerLayers;
namespace Calvobex.GoogleMap.FeatureLayers.Collections
{
    public sealed partial class FeatureLayerCollection
    {
        /// <summary>
        /// Subscribers are held in clusterableBubblePinDragEndHandler, and the remove accessor
        /// works on the same field, so a handler added here can be taken off again.
        /// </summary>
        public event EventHandler<FeatureDragEventArgs> ClusterableBubblePinDragEnd
        {
            add
            {
                EventHandler<FeatureDragEventArgs> current = clusterableBubblePinDragEndHandler;
                EventHandler<FeatureDragEventArgs> previous;
                do
                {
                    previous = current;
                    // Combine with a null previous returns value itself, so the first subscriber
                    // becomes the whole list; a null value leaves previous unchanged, and the swap
                    // rewrites the same delegate.
                    EventHandler<FeatureDragEventArgs> combined = (EventHandler<FeatureDragEventArgs>)Delegate.Combine(previous, value);
                    // CompareExchange writes combined only if the field still holds previous, and
                    // it returns what the field held. Example: the field holds A and two threads
                    // add B and C at once; the first swap stores A+B, the second sees A+B instead
                    // of A, loops with previous = A+B and stores A+B+C, so neither handler is
                    // lost.
                    current = Interlocked.CompareExchange(ref clusterableBubblePinDragEndHandler, combined, previous);
                }
                while (current != previous);
            }
            remove
            {
                EventHandler<FeatureDragEventArgs> current = clusterableBubblePinDragEndHandler;
                EventHandler<FeatureDragEventArgs> previous;
                do
                {
                    previous = current;
                    // Remove drops only the last occurrence of value; if value was never added,
                    // previous comes back unchanged, and removing the sole handler yields null.
                    EventHandler<FeatureDragEventArgs> reduced = (EventHandler<FeatureDragEventArgs>)Delegate.Remove(previous, value);
                    current = Interlocked.CompareExchange(ref clusterableBubblePinDragEndHandler, reduced, previous);
                }
                while (current != previous);
            }
        }

        /// <summary>
        /// Backed by FeatureMouseHandler25 and updated with the same compare-and-swap retry as the
        /// drag-end event.
        /// </summary>
        public event EventHandler<FeatureMouseEventArgs> FoamPinMouseOver
        {
            add
            {
                EventHandler<FeatureMouseEventArgs> current = FeatureMouseHandler25;
                EventHandler<FeatureMouseEventArgs> previous;
                do
                {
                    previous = current;
                    EventHandler<FeatureMouseEventArgs> combined = (EventHandler<FeatureMouseEventArgs>)Delegate.Combine(previous, value);
                    current = Interlocked.CompareExchange(ref FeatureMouseHandler25, combined, previous);
                }
                while (current != previous);
            }
            remove
            {
                EventHandler<FeatureMouseEventArgs> current = FeatureMouseHandler25;
                EventHandler<FeatureMouseEventArgs> previous;
                do
                {
                    previous = current;
                    EventHandler<FeatureMouseEventArgs> reduced = (EventHandler<FeatureMouseEventArgs>)Delegate.Remove(previous, value);
                    current = Interlocked.CompareExchange(ref FeatureMouseHandler25, reduced, previous);
                }
                while (current != previous);
            }
        }

        /// <summary>
        /// Backed by FeatureMouseHandler26, a field separate from the mouse-over one, so
        /// subscribing to one event never changes the other's list.
        /// </summary>
        public event EventHandler<FeatureMouseEventArgs> FoamPinMouseOut
        {
            add
            {
                EventHandler<FeatureMouseEventArgs> current = FeatureMouseHandler26;
                EventHandler<FeatureMouseEventArgs> previous;
                do
                {
                    previous = current;
                    EventHandler<FeatureMouseEventArgs> combined = (EventHandler<FeatureMouseEventArgs>)Delegate.Combine(previous, value);
                    current = Interlocked.CompareExchange(ref FeatureMouseHandler26, combined, previous);
                }
                while (current != previous);
            }
            remove
            {
                EventHandler<FeatureMouseEventArgs> current = FeatureMouseHandler26;
                EventHandler<FeatureMouseEventArgs> previous;
                do
                {
                    previous = current;
                    // A handler added twice is still subscribed once after one removal, because
                    // each remove call drops a single copy.
                    EventHandler<FeatureMouseEventArgs> reduced = (EventHandler<FeatureMouseEventArgs>)Delegate.Remove(previous, value);
                    current = Interlocked.CompareExchange(ref FeatureMouseHandler26, reduced, previous);
                }
                while (current != previous);
            }
        }

        /// <summary>
        /// Click subscribers live in featureMouseClickEvent149 and are added with the same retry
        /// loop.
        /// </summary>
        public event EventHandler<FeatureMouseClickEventArgs> FoamPinMouseClick
        {
            add
            {
                EventHandler<FeatureMouseClickEventArgs> current = featureMouseClickEvent149;
                EventHandler<FeatureMouseClickEventArgs> previous;
                do
                {
                    previous = current;
                    EventHandler<FeatureMouseClickEventArgs> combined = (EventHandler<FeatureMouseClickEventArgs>)Delegate.Combine(previous, value);
                    current = Interlocked.CompareExchange(ref featureMouseClickEvent149, combined, previous);
                }
                while (current != previous);
            }
            remove
            {
                EventHandler<FeatureMouseClickEventArgs> current = featureMouseClickEvent149;
                EventHandler<FeatureMouseClickEventArgs> previous;
                do
                {
                    previous = current;
                    EventHandler<FeatureMouseClickEventArgs> reduced = (EventHandler<FeatureMouseClickEventArgs>)Delegate.Remove(previous, value);
                    // If the swap fails because another thread changed the field, the loop repeats
                    // with the newer list, so that thread's change is kept.
                    current = Interlocked.CompareExchange(ref featureMouseClickEvent149, reduced, previous);
                }
                while (current != previous);
            }
        }

        /// <summary>
        /// Double-click subscribers live in featureMouseDoubleClickEvent150, and add and remove
        /// follow the same snapshot, build and swap pattern.
        /// </summary>
        public event EventHandler<FeatureMouseDoubleClickEventArgs> FoamPinMouseDoubleClick
        {
            add
            {
                EventHandler<FeatureMouseDoubleClickEventArgs> current = featureMouseDoubleClickEvent150;
                EventHandler<FeatureMouseDoubleClickEventArgs> previous;
                do
                {
                    previous = current;
                    EventHandler<FeatureMouseDoubleClickEventArgs> combined = (EventHandler<FeatureMouseDoubleClickEventArgs>)Delegate.Combine(previous, value);
                    current = Interlocked.CompareExchange(ref featureMouseDoubleClickEvent150, combined, previous);
                }
                while (current != previous);
            }
            remove
            {
                EventHandler<FeatureMouseDoubleClickEventArgs> current = featureMouseDoubleClickEvent150;
                EventHandler<FeatureMouseDoubleClickEventArgs> previous;
                do
                {
                    previous = current;
                    EventHandler<FeatureMouseDoubleClickEventArgs> reduced = (EventHandler<FeatureMouseDoubleClickEventArgs>)Delegate.Remove(previous, value);
                    current = Interlocked.CompareExchange(ref featureMouseDoubleClickEvent150, reduced, previous);
                }
                while (current != previous);
            }
        }
    }
}
