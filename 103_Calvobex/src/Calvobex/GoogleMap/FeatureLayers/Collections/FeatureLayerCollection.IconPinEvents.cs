/*
 * Publishes five icon pin events on the feature layer collection: mouse out, click, double click,
 * drag start and drag. Each event stores its subscribers in its own delegate field, and its add
 * and remove accessors update that field without a lock, using a compare-and-swap retry loop. Code
 * elsewhere in the class reads these fields to raise the events. Drag start and drag share one
 * argument type but use separate fields, so subscribing to one never subscribes to the other.
 */
using System;
using System.Threading;
using Calvobex.GoogleMap.FeatureLayers.Events;

namespace Calvobex.GoogleMap.FeatureLayers.Collections
{
    public sealed partial class FeatureLayerCollection
    {
        #region Marker Events

        #region Icon Pin Mouse Events
        /// <summary>
        /// Subscribers are kept in FeatureMouseHandler14; the accessors below replace that field
        /// with a new combined delegate instead of changing it in place.
        /// </summary>
        public event EventHandler<FeatureMouseEventArgs> IconPinMouseOut
        {
            add
            {
                // The field is read once before the loop. After that, each retry takes its
                // snapshot from the value CompareExchange returned, so the field is not read
                // again.
                EventHandler<FeatureMouseEventArgs> current = FeatureMouseHandler14;
                EventHandler<FeatureMouseEventArgs> previous;
                do
                {
                    previous = current;
                    // Delegates are immutable, so Combine builds a new invocation list and leaves
                    // previous as it was. If value is null, Combine returns previous unchanged. If
                    // the same handler is added twice, it appears twice in the list and is called
                    // twice.
                    EventHandler<FeatureMouseEventArgs> updated = (EventHandler<FeatureMouseEventArgs>)Delegate.Combine(previous, value);
                    // CompareExchange writes updated only if the field still holds previous, and
                    // it returns whatever the field held. Example: the field holds [A], and two
                    // threads add B and C at the same time. One thread stores [A,B]. The other
                    // thread built [A,C], but CompareExchange returns [A,B], which is not its
                    // snapshot, so it loops and stores [A,B,C]. No subscriber is lost.
                    current = Interlocked.CompareExchange(ref FeatureMouseHandler14, updated, previous);
                }
                while (!ReferenceEquals(current, previous));
            }
            // Removal uses the same retry loop, so a removal that races with an add on another
            // thread is also retried rather than lost.
            remove
            {
                EventHandler<FeatureMouseEventArgs> current = FeatureMouseHandler14;
                EventHandler<FeatureMouseEventArgs> previous;
                do
                {
                    previous = current;
                    // Remove takes out the last occurrence of value's invocation list. Removing a
                    // handler that was never added returns previous unchanged. The
                    // compare-and-swap then stores the same reference, and the loop ends on its
                    // first pass.
                    EventHandler<FeatureMouseEventArgs> updated = (EventHandler<FeatureMouseEventArgs>)Delegate.Remove(previous, value);
                    current = Interlocked.CompareExchange(ref FeatureMouseHandler14, updated, previous);
                }
                while (!ReferenceEquals(current, previous));
            }
        }

        /// <summary>
        /// Click subscribers live in featureMouseClickEvent92 and follow the same compare-and-swap
        /// pattern as IconPinMouseOut.
        /// </summary>
        public event EventHandler<FeatureMouseClickEventArgs> IconPinMouseClick
        {
            add
            {
                EventHandler<FeatureMouseClickEventArgs> current = featureMouseClickEvent92;
                EventHandler<FeatureMouseClickEventArgs> previous;
                do
                {
                    previous = current;
                    EventHandler<FeatureMouseClickEventArgs> updated = (EventHandler<FeatureMouseClickEventArgs>)Delegate.Combine(previous, value);
                    current = Interlocked.CompareExchange(ref featureMouseClickEvent92, updated, previous);
                }
                while (!ReferenceEquals(current, previous));
            }
            remove
            {
                EventHandler<FeatureMouseClickEventArgs> current = featureMouseClickEvent92;
                EventHandler<FeatureMouseClickEventArgs> previous;
                do
                {
                    previous = current;
                    EventHandler<FeatureMouseClickEventArgs> updated = (EventHandler<FeatureMouseClickEventArgs>)Delegate.Remove(previous, value);
                    current = Interlocked.CompareExchange(ref featureMouseClickEvent92, updated, previous);
                }
                while (!ReferenceEquals(current, previous));
            }
        }

        /// <summary>
        /// Double-click subscribers live in featureMouseDoubleClickEvent93, separate from the
        /// single-click field. Subscribing to one event therefore never adds a handler to the
        /// other.
        /// </summary>
        public event EventHandler<FeatureMouseDoubleClickEventArgs> IconPinMouseDoubleClick
        {
            add
            {
                EventHandler<FeatureMouseDoubleClickEventArgs> current = featureMouseDoubleClickEvent93;
                EventHandler<FeatureMouseDoubleClickEventArgs> previous;
                do
                {
                    previous = current;
                    EventHandler<FeatureMouseDoubleClickEventArgs> updated = (EventHandler<FeatureMouseDoubleClickEventArgs>)Delegate.Combine(previous, value);
                    current = Interlocked.CompareExchange(ref featureMouseDoubleClickEvent93, updated, previous);
                }
                while (!ReferenceEquals(current, previous));
            }
            remove
            {
                EventHandler<FeatureMouseDoubleClickEventArgs> current = featureMouseDoubleClickEvent93;
                EventHandler<FeatureMouseDoubleClickEventArgs> previous;
                do
                {
                    previous = current;
                    EventHandler<FeatureMouseDoubleClickEventArgs> updated = (EventHandler<FeatureMouseDoubleClickEventArgs>)Delegate.Remove(previous, value);
                    current = Interlocked.CompareExchange(ref featureMouseDoubleClickEvent93, updated, previous);
                }
                while (!ReferenceEquals(current, previous));
            }
        }
        #endregion


        #region Icon Pin Drag Events
        /// <summary>
        /// Drag start subscribers live in featureDragEvent94.
        /// </summary>
        public event EventHandler<FeatureDragEventArgs> IconPinDragStart
        {
            add
            {
                EventHandler<FeatureDragEventArgs> current = featureDragEvent94;
                EventHandler<FeatureDragEventArgs> previous;
                do
                {
                    previous = current;
                    EventHandler<FeatureDragEventArgs> updated = (EventHandler<FeatureDragEventArgs>)Delegate.Combine(previous, value);
                    current = Interlocked.CompareExchange(ref featureDragEvent94, updated, previous);
                }
                while (!ReferenceEquals(current, previous));
            }
            remove
            {
                EventHandler<FeatureDragEventArgs> current = featureDragEvent94;
                EventHandler<FeatureDragEventArgs> previous;
                do
                {
                    previous = current;
                    EventHandler<FeatureDragEventArgs> updated = (EventHandler<FeatureDragEventArgs>)Delegate.Remove(previous, value);
                    current = Interlocked.CompareExchange(ref featureDragEvent94, updated, previous);
                }
                while (!ReferenceEquals(current, previous));
            }
        }

        /// <summary>
        /// Continuous drag subscribers live in featureDragEvent95. It is a separate field from drag
        /// start, even though both events carry FeatureDragEventArgs.
        /// </summary>
        public event EventHandler<FeatureDragEventArgs> IconPinDrag
        {
            add
            {
                EventHandler<FeatureDragEventArgs> current = featureDragEvent95;
                EventHandler<FeatureDragEventArgs> previous;
                do
                {
                    previous = current;
                    EventHandler<FeatureDragEventArgs> updated = (EventHandler<FeatureDragEventArgs>)Delegate.Combine(previous, value);
                    current = Interlocked.CompareExchange(ref featureDragEvent95, updated, previous);
                }
                while (!ReferenceEquals(current, previous));
            }
            remove
            {
                EventHandler<FeatureDragEventArgs> current = featureDragEvent95;
                EventHandler<FeatureDragEventArgs> previous;
                do
                {
                    previous = current;
                    EventHandler<FeatureDragEventArgs> updated = (EventHandler<FeatureDragEventArgs>)Delegate.Remove(previous, value);
                    // If the field changed after the snapshot, the returned value becomes the next
                    // snapshot, and the loop exits only once the swap succeeds.
                    current = Interlocked.CompareExchange(ref featureDragEvent95, updated, previous);
                }
                while (!ReferenceEquals(current, previous));
            }
        }
        #endregion

        #endregion
    }
}
