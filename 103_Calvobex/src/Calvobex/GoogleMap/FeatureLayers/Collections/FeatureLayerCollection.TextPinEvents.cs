/*
 * Exposes five public text-pin events (click, double click, drag start, drag and drag end), each
 * backed by its own delegate field of this partial class. Every add and remove accessor updates
 * its field with the same lock-free retry loop. It reads the current delegate, builds a new
 * combined or reduced delegate, and publishes it with Interlocked.CompareExchange only if no other
 * thread changed the field in between. Because delegates are immutable, a raiser reading a field
 * sees either the old or the new subscriber list, never a partial one.
 */
using Calvobex.GoogleMap.FeatureLayers.Events;
using System;
using System.Threading;

namespace Calvobex.GoogleMap.FeatureLayers.Collections
{
    public sealed partial class FeatureLayerCollection
    {
        /// <summary>
        /// Subscriptions for text-pin clicks live in featureMouseClickEvent111, separate from the
        /// double-click field.
        /// </summary>
        public event EventHandler<FeatureMouseClickEventArgs> TextPinMouseClick
        {
            add
            {
                // This snapshot is the value the exchange below expects. If another thread swaps
                // the field first, the loop retries from the value that thread left.
                EventHandler<FeatureMouseClickEventArgs> val = featureMouseClickEvent111;
                EventHandler<FeatureMouseClickEventArgs> val3;
                do
                {
                    val3 = val;
                    // Delegate.Combine returns the other operand when either side is null. Adding
                    // a null handler therefore rewrites the same delegate, and the first
                    // subscriber becomes the whole list.
                    EventHandler<FeatureMouseClickEventArgs> value2 = (EventHandler<FeatureMouseClickEventArgs>)Delegate.Combine(val3, value);
                    // CompareExchange returns what the field held before the call. Equality with
                    // val3 means the new delegate was stored; otherwise val now holds the newer
                    // list for the next attempt.
                    val = Interlocked.CompareExchange(ref featureMouseClickEvent111, value2, val3);
                }
                while (val != val3);
            }
            remove
            {
                // Removal retries the same way, so a concurrent add is not lost when both change
                // the field at once.
                EventHandler<FeatureMouseClickEventArgs> val = featureMouseClickEvent111;
                EventHandler<FeatureMouseClickEventArgs> val3;
                do
                {
                    val3 = val;
                    // Delegate.Remove drops only the last matching occurrence. With h subscribed
                    // twice, one removal leaves one h. It returns null once the list is empty and
                    // leaves the list unchanged if value is absent.
                    EventHandler<FeatureMouseClickEventArgs> value2 = (EventHandler<FeatureMouseClickEventArgs>)Delegate.Remove(val3, value);
                    val = Interlocked.CompareExchange(ref featureMouseClickEvent111, value2, val3);
                }
                while (val != val3);
            }
        }

        /// <summary>
        /// Double-click handlers are kept in featureMouseDoubleClickEvent112 and use the same
        /// compare-and-swap loop as the click event.
        /// </summary>
        public event EventHandler<FeatureMouseDoubleClickEventArgs> TextPinMouseDoubleClick
        {
            add
            {
                EventHandler<FeatureMouseDoubleClickEventArgs> val = featureMouseDoubleClickEvent112;
                EventHandler<FeatureMouseDoubleClickEventArgs> val3;
                do
                {
                    val3 = val;
                    EventHandler<FeatureMouseDoubleClickEventArgs> value2 = (EventHandler<FeatureMouseDoubleClickEventArgs>)Delegate.Combine(val3, value);
                    val = Interlocked.CompareExchange(ref featureMouseDoubleClickEvent112, value2, val3);
                }
                while (val != val3);
            }
            remove
            {
                EventHandler<FeatureMouseDoubleClickEventArgs> val = featureMouseDoubleClickEvent112;
                EventHandler<FeatureMouseDoubleClickEventArgs> val3;
                do
                {
                    val3 = val;
                    // As in the click event, removing the last handler sets the field back to
                    // null.
                    EventHandler<FeatureMouseDoubleClickEventArgs> value2 = (EventHandler<FeatureMouseDoubleClickEventArgs>)Delegate.Remove(val3, value);
                    val = Interlocked.CompareExchange(ref featureMouseDoubleClickEvent112, value2, val3);
                }
                while (val != val3);
            }
        }

        /// <summary>
        /// The three drag events share FeatureDragEventArgs, but each has its own field (113, 114
        /// and 115), so subscribing to one does not subscribe to the others.
        /// </summary>
        public event EventHandler<FeatureDragEventArgs> TextPinDragStart
        {
            add
            {
                EventHandler<FeatureDragEventArgs> val = featureDragEvent113;
                EventHandler<FeatureDragEventArgs> val3;
                do
                {
                    val3 = val;
                    EventHandler<FeatureDragEventArgs> value2 = (EventHandler<FeatureDragEventArgs>)Delegate.Combine(val3, value);
                    val = Interlocked.CompareExchange(ref featureDragEvent113, value2, val3);
                }
                while (val != val3);
            }
            remove
            {
                EventHandler<FeatureDragEventArgs> val = featureDragEvent113;
                EventHandler<FeatureDragEventArgs> val3;
                do
                {
                    val3 = val;
                    EventHandler<FeatureDragEventArgs> value2 = (EventHandler<FeatureDragEventArgs>)Delegate.Remove(val3, value);
                    val = Interlocked.CompareExchange(ref featureDragEvent113, value2, val3);
                }
                while (val != val3);
            }
        }

        /// <summary>
        /// Handlers for the ongoing drag are stored in featureDragEvent114, apart from the start
        /// and end fields.
        /// </summary>
        public event EventHandler<FeatureDragEventArgs> TextPinDrag
        {
            add
            {
                EventHandler<FeatureDragEventArgs> val = featureDragEvent114;
                EventHandler<FeatureDragEventArgs> val3;
                do
                {
                    val3 = val;
                    EventHandler<FeatureDragEventArgs> value2 = (EventHandler<FeatureDragEventArgs>)Delegate.Combine(val3, value);
                    // A failed exchange here means a racing add or remove won. The combine is
                    // redone against that newer list rather than overwriting it.
                    val = Interlocked.CompareExchange(ref featureDragEvent114, value2, val3);
                }
                while (val != val3);
            }
            remove
            {
                EventHandler<FeatureDragEventArgs> val = featureDragEvent114;
                EventHandler<FeatureDragEventArgs> val3;
                do
                {
                    val3 = val;
                    EventHandler<FeatureDragEventArgs> value2 = (EventHandler<FeatureDragEventArgs>)Delegate.Remove(val3, value);
                    val = Interlocked.CompareExchange(ref featureDragEvent114, value2, val3);
                }
                while (val != val3);
            }
        }

        /// <summary>
        /// Drag-end handlers live in featureDragEvent115 and follow the same lock-free add and
        /// remove pattern.
        /// </summary>
        public event EventHandler<FeatureDragEventArgs> TextPinDragEnd
        {
            add
            {
                EventHandler<FeatureDragEventArgs> val = featureDragEvent115;
                EventHandler<FeatureDragEventArgs> val3;
                do
                {
                    val3 = val;
                    EventHandler<FeatureDragEventArgs> value2 = (EventHandler<FeatureDragEventArgs>)Delegate.Combine(val3, value);
                    val = Interlocked.CompareExchange(ref featureDragEvent115, value2, val3);
                }
                while (val != val3);
            }
            remove
            {
                EventHandler<FeatureDragEventArgs> val = featureDragEvent115;
                EventHandler<FeatureDragEventArgs> val3;
                do
                {
                    val3 = val;
                    // Removing a handler that was never added returns the current list itself, so
                    // the exchange stores an identical value and the loop ends.
                    EventHandler<FeatureDragEventArgs> value2 = (EventHandler<FeatureDragEventArgs>)Delegate.Remove(val3, value);
                    val = Interlocked.CompareExchange(ref featureDragEvent115, value2, val3);
                }
                while (val != val3);
            }
        }
    }
}
