/*
 * Exposes five mouse and drag events for clusterable foam pins, each with hand-written add and
 * remove accessors instead of field-like ones. Every accessor runs the same lock-free loop: it
 * reads the event's backing delegate field, builds a combined or reduced delegate, and publishes
 * it with Interlocked.CompareExchange only if the field still holds the value that was read. Each
 * event owns one backing field, so subscribing to one event never changes another.
 */
using Calvobex.GoogleMap.FeatureLayers.Events;

using System;
using System.Threading;

namespace Calvobex.GoogleMap.FeatureLayers.Collections
{
    public sealed partial class FeatureLayerCollection
    {
        /// <summary>
        /// Handlers for this event live in featureMouseClickEvent161.
        /// </summary>
        public event EventHandler<FeatureMouseClickEventArgs> ClusterableFoamPinMouseClick
        {
            add
            {
                EventHandler<FeatureMouseClickEventArgs> original;
                EventHandler<FeatureMouseClickEventArgs> value2;
                // The loop has no exit condition; it ends only through the break, once an exchange
                // succeeds.
                for (original = (this.featureMouseClickEvent161); ; )
                {
                    value2 = original;
                    // Delegates are immutable, so value2 + value builds a new multicast delegate,
                    // and CompareExchange stores it only if the field still equals value2. It
                    // returns whatever the field held. For example, if this call reads A and
                    // another thread stores A+B first, the exchange returns A+B, which is not A.
                    // The loop then retries from A+B and produces A+B+C, so B is not lost.
                    original = Interlocked.CompareExchange(ref this.featureMouseClickEvent161, value2 + value, value2);
                    // A returned value equal to the snapshot means this call's write was the one
                    // stored.
                    if (original == value2) break;
                }
            }

            remove
            {
                EventHandler<FeatureMouseClickEventArgs> original;
                EventHandler<FeatureMouseClickEventArgs> value2;
                for (original = (this.featureMouseClickEvent161); ; )
                {
                    value2 = original;
                    // Subtraction drops the last occurrence of value from the invocation list.
                    // Removing a handler that was never added leaves the list unchanged, and
                    // removing the only handler sets the field to null.
                    original = Interlocked.CompareExchange(ref this.featureMouseClickEvent161, value2 - value, value2);
                    if (original == value2) break;
                }
            }
        }

        /// <summary>
        /// Uses the same retry pattern, backed by featureMouseDoubleClickEvent162.
        /// </summary>
        public event EventHandler<FeatureMouseDoubleClickEventArgs> ClusterableFoamPinMouseDoubleClick
        {
            add
            {
                EventHandler<FeatureMouseDoubleClickEventArgs> original;
                EventHandler<FeatureMouseDoubleClickEventArgs> value2;
                for (original = (this.featureMouseDoubleClickEvent162); ; )
                {
                    value2 = original;
                    original = Interlocked.CompareExchange(ref this.featureMouseDoubleClickEvent162, value2 + value, value2);
                    if (original == value2) break;
                }
            }

            remove
            {
                EventHandler<FeatureMouseDoubleClickEventArgs> original;
                EventHandler<FeatureMouseDoubleClickEventArgs> value2;
                for (original = (this.featureMouseDoubleClickEvent162); ; )
                {
                    value2 = original;
                    // A failed exchange means another subscriber changed the field, so the
                    // subtraction is redone on the newer list.
                    original = Interlocked.CompareExchange(ref this.featureMouseDoubleClickEvent162, value2 - value, value2);
                    if (original == value2) break;
                }
            }
        }

        /// <summary>
        /// Drag start handlers are kept in dragStartHandler4, separate from the other drag events
        /// even though all three share FeatureDragEventArgs.
        /// </summary>
        public event EventHandler<FeatureDragEventArgs> ClusterableFoamPinDragStart
        {
            add
            {
                EventHandler<FeatureDragEventArgs> original;
                EventHandler<FeatureDragEventArgs> value2;
                for (original = (this.dragStartHandler4); ; )
                {
                    value2 = original;
                    original = Interlocked.CompareExchange(ref this.dragStartHandler4, value2 + value, value2);
                    if (original == value2) break;
                }
            }

            remove
            {
                EventHandler<FeatureDragEventArgs> original;
                EventHandler<FeatureDragEventArgs> value2;
                for (original = (this.dragStartHandler4); ; )
                {
                    value2 = original;
                    // Removing is retried until no concurrent add or remove has slipped in between
                    // the read and the exchange.
                    original = Interlocked.CompareExchange(ref this.dragStartHandler4, value2 - value, value2);
                    if (original == value2) break;
                }
            }
        }

        /// <summary>
        /// Backed by dragHandler5.
        /// </summary>
        public event EventHandler<FeatureDragEventArgs> ClusterableFoamPinDrag
        {
            add
            {
                EventHandler<FeatureDragEventArgs> original;
                EventHandler<FeatureDragEventArgs> value2;
                for (original = (this.dragHandler5); ; )
                {
                    value2 = original;
                    original = Interlocked.CompareExchange(ref this.dragHandler5, value2 + value, value2);
                    if (original == value2) break;
                }
            }

            remove
            {
                EventHandler<FeatureDragEventArgs> original;
                EventHandler<FeatureDragEventArgs> value2;
                for (original = (this.dragHandler5); ; )
                {
                    value2 = original;
                    // Each retry uses the value that CompareExchange returned, so the field is not
                    // read again.
                    original = Interlocked.CompareExchange(ref this.dragHandler5, value2 - value, value2);
                    if (original == value2) break;
                }
            }
        }

        /// <summary>
        /// Backed by dragEndHandler3.
        /// </summary>
        public event EventHandler<FeatureDragEventArgs> ClusterableFoamPinDragEnd
        {
            add
            {
                EventHandler<FeatureDragEventArgs> original;
                EventHandler<FeatureDragEventArgs> value2;
                for (original = (this.dragEndHandler3); ; )
                {
                    value2 = original;
                    original = Interlocked.CompareExchange(ref this.dragEndHandler3, value2 + value, value2);
                    if (original == value2) break;
                }
            }

            remove
            {
                EventHandler<FeatureDragEventArgs> original;
                EventHandler<FeatureDragEventArgs> value2;
                for (original = (this.dragEndHandler3); ; )
                {
                    value2 = original;
                    // Same removal rules as the other events: missing handlers are ignored, and an
                    // empty list becomes null.
                    original = Interlocked.CompareExchange(ref this.dragEndHandler3, value2 - value, value2);
                    if (original == value2) break;
                }
            }
        }
    }
}
