/*
 * Declares five rectangle events on the collection (mouse over, mouse out, click, double click and
 * drag start), each backed by its own delegate field and given custom add and remove accessors.
 * Every accessor follows one lock-free pattern: it reads the field, builds a new combined or
 * reduced delegate, and stores it with Interlocked.CompareExchange only if the field still holds
 * the value it read. Otherwise it retries with the newer value. Because delegates are immutable,
 * concurrent subscriptions cannot overwrite one another and no lock is taken.
 */
using System;
using System.Threading;
using Calvobex.GoogleMap.FeatureLayers.Events;

namespace Calvobex.GoogleMap.FeatureLayers.Collections
{
    /// <summary>
    ///     Collection of FeatureLayer objects
    /// </summary>
    public sealed partial class FeatureLayerCollection
    {        
        /// <summary>
        ///     Event handler type for when a rectangle is under the mouse pointer
        /// </summary>
        public event EventHandler<FeatureMouseEventArgs> RectangleMouseOver
        {
            // Subscribing retries until no other thread has replaced ebx between the read and the
            // swap.
            add
            {
                // This snapshot is only a starting guess; the loop checks it against the live
                // field before anything is published.
                EventHandler<FeatureMouseEventArgs> current = ebx;
                EventHandler<FeatureMouseEventArgs> previous;
                do
                {
                    previous = current;
                    // Delegate.Combine returns value alone when previous is null, so the first
                    // subscriber becomes the whole list. A null value leaves previous unchanged.
                    var combined = (EventHandler<FeatureMouseEventArgs>)Delegate.Combine(previous, value);
                    // CompareExchange returns what ebx held before the call. If another thread
                    // stored Y after this one read X, the result is Y, nothing is written, and the
                    // loop repeats with Y as the new base.
                    current = Interlocked.CompareExchange(ref ebx, combined, previous);
                } while (current != previous);
            }
            // Unsubscribing uses the same compare-and-swap loop, so a removal racing with an add
            // keeps both changes.
            remove
            {
                EventHandler<FeatureMouseEventArgs> current = ebx;
                EventHandler<FeatureMouseEventArgs> previous;
                do
                {
                    previous = current;
                    // Delegate.Remove drops the last occurrence of value's invocation list. It
                    // returns previous unchanged if value is not subscribed, and null once the
                    // only handler is removed.
                    var reduced = (EventHandler<FeatureMouseEventArgs>)Delegate.Remove(previous, value);
                    // The swap succeeds only while ebx still equals previous. A failed swap hands
                    // back the newer list for the next attempt.
                    current = Interlocked.CompareExchange(ref ebx, reduced, previous);
                } while (current != previous);
            }
        }

        /// <summary>
        ///     Event handler type for when the mouse has left the rectangle
        /// </summary>
        public event EventHandler<FeatureMouseEventArgs> RectangleMouseOut
        {
            // Same add loop as RectangleMouseOver, but against ebw.
            add
            {
                EventHandler<FeatureMouseEventArgs> current = ebw;
                EventHandler<FeatureMouseEventArgs> previous;
                do
                {
                    previous = current;
                    var combined = (EventHandler<FeatureMouseEventArgs>)Delegate.Combine(previous, value);
                    current = Interlocked.CompareExchange(ref ebw, combined, previous);
                } while (current != previous);
            }
            // Removal from ebw, retried whenever a concurrent change is seen.
            remove
            {
                EventHandler<FeatureMouseEventArgs> current = ebw;
                EventHandler<FeatureMouseEventArgs> previous;
                do
                {
                    previous = current;
                    var reduced = (EventHandler<FeatureMouseEventArgs>)Delegate.Remove(previous, value);
                    current = Interlocked.CompareExchange(ref ebw, reduced, previous);
                } while (current != previous);
            }
        }

        /// <summary>
        ///     Event handler type for when the rectangle is clicked
        /// </summary>
        public event EventHandler<FeatureMouseClickEventArgs> RectangleMouseClick
        {
            // The click event uses its own argument type and field eby, with the identical add
            // loop.
            add
            {
                EventHandler<FeatureMouseClickEventArgs> current = eby;
                EventHandler<FeatureMouseClickEventArgs> previous;
                do
                {
                    previous = current;
                    var combined = (EventHandler<FeatureMouseClickEventArgs>)Delegate.Combine(previous, value);
                    current = Interlocked.CompareExchange(ref eby, combined, previous);
                } while (current != previous);
            }
            // Removes a click handler from eby using the compare-and-swap retry.
            remove
            {
                EventHandler<FeatureMouseClickEventArgs> current = eby;
                EventHandler<FeatureMouseClickEventArgs> previous;
                do
                {
                    previous = current;
                    var reduced = (EventHandler<FeatureMouseClickEventArgs>)Delegate.Remove(previous, value);
                    current = Interlocked.CompareExchange(ref eby, reduced, previous);
                } while (current != previous);
            }
        }

        /// <summary>
        ///     Event handler type for when the rectangle is double clicked
        /// </summary>
        public event EventHandler<FeatureMouseDoubleClickEventArgs> RectangleMouseDoubleClick
        {
            // Double-click subscriptions are combined into ebz with the same lock-free loop.
            add
            {
                EventHandler<FeatureMouseDoubleClickEventArgs> current = ebz;
                EventHandler<FeatureMouseDoubleClickEventArgs> previous;
                do
                {
                    previous = current;
                    var combined = (EventHandler<FeatureMouseDoubleClickEventArgs>)Delegate.Combine(previous, value);
                    current = Interlocked.CompareExchange(ref ebz, combined, previous);
                } while (current != previous);
            }
            // Removes a double-click handler from ebz, retrying if ebz changed after it was read.
            remove
            {
                EventHandler<FeatureMouseDoubleClickEventArgs> current = ebz;
                EventHandler<FeatureMouseDoubleClickEventArgs> previous;
                do
                {
                    previous = current;
                    var reduced = (EventHandler<FeatureMouseDoubleClickEventArgs>)Delegate.Remove(previous, value);
                    current = Interlocked.CompareExchange(ref ebz, reduced, previous);
                } while (current != previous);
            }
        }

        /// <summary>
        ///     Event handler type for when a user starts dragging the rectangle
        /// </summary>
        public event EventHandler<FeatureDragEventArgs> RectangleDragStart
        {
            // Drag-start subscriptions go into eca through the same pattern.
            add
            {
                EventHandler<FeatureDragEventArgs> current = eca;
                EventHandler<FeatureDragEventArgs> previous;
                do
                {
                    previous = current;
                    var combined = (EventHandler<FeatureDragEventArgs>)Delegate.Combine(previous, value);
                    current = Interlocked.CompareExchange(ref eca, combined, previous);
                } while (current != previous);
            }
            remove
            {
                EventHandler<FeatureDragEventArgs> current = eca;
                EventHandler<FeatureDragEventArgs> previous;
                do
                {
                    previous = current;
                    var reduced = (EventHandler<FeatureDragEventArgs>)Delegate.Remove(previous, value);
                    // If eca no longer equals previous, the loop reruns Delegate.Remove on the
                    // current list, so the handler is removed from the latest value.
                    current = Interlocked.CompareExchange(ref eca, reduced, previous);
                } while (current != previous);
            }
        }
    }
}
