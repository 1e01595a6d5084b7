/*
 * Five public events on the collection, covering drag and drag-end for clusterable text pins and
 * mouse over, out and click for bubble pins, each keep their handlers in a delegate field and
 * update it without a lock. Every add or remove accessor reads the field and builds a new delegate
 * with the handler added or taken out. It then publishes that delegate with
 * Interlocked.CompareExchange only if the field still holds what was read, and otherwise retries
 * from the value found there. Delegates are immutable, so any read of a field gets a whole handler
 * list and never one half updated.
 */
using System;
using System.Threading;
using Calvobex.GoogleMap.FeatureLayers.Events;

namespace Calvobex.GoogleMap.FeatureLayers.Collections {
    public sealed partial class FeatureLayerCollection {
        /// <summary>
        /// Worked case: two threads add A and B at once to an empty field. Both read null, and one
        /// thread's exchange stores A and gets null back, so it exits. The other thread gets A
        /// back, which differs from its null, so it loops, combines A with B, stores A+B and exits.
        /// Neither subscription is lost.
        /// </summary>
        public event System.EventHandler<FeatureDragEventArgs> ClusterableTextPinDrag {
            add {
                EventHandler<FeatureDragEventArgs> current = clusterableTextPinDragHandlers;
                EventHandler<FeatureDragEventArgs> previous;
                do {
                    previous = current;
                    // Combine builds a new delegate and leaves previous untouched. If previous is
                    // null the result is value itself, and if value is null the result is
                    // previous, so the exchange still succeeds and the loop ends.
                    EventHandler<FeatureDragEventArgs> updated = (EventHandler<FeatureDragEventArgs>)Delegate.Combine(previous, value);
                    // The field is replaced only when it still equals previous, and the call
                    // returns what the field held just before. A match with previous means this
                    // thread's write took effect.
                    current = Interlocked.CompareExchange(ref clusterableTextPinDragHandlers, updated, previous);
                } while (current != previous);
            }
            // Removal follows the same read, build and exchange loop, so it cannot overwrite a
            // handler added concurrently by another thread.
            remove {
                EventHandler<FeatureDragEventArgs> current = clusterableTextPinDragHandlers;
                EventHandler<FeatureDragEventArgs> previous;
                do {
                    previous = current;
                    // Remove takes out the last occurrence of value's invocation list. If value is
                    // not subscribed, the result is previous unchanged. Removing the only handler
                    // leaves null in the field.
                    EventHandler<FeatureDragEventArgs> updated = (EventHandler<FeatureDragEventArgs>)Delegate.Remove(previous, value);
                    current = Interlocked.CompareExchange(ref clusterableTextPinDragHandlers, updated, previous);
                } while (current != previous);
            }
        }

        /// <summary>
        /// Same lock-free pattern as ClusterableTextPinDrag, backed by
        /// clusterableTextPinDragEndHandlers.
        /// </summary>
        public event System.EventHandler<FeatureDragEventArgs> ClusterableTextPinDragEnd {
            add {
                EventHandler<FeatureDragEventArgs> current = clusterableTextPinDragEndHandlers;
                EventHandler<FeatureDragEventArgs> previous;
                do {
                    previous = current;
                    EventHandler<FeatureDragEventArgs> updated = (EventHandler<FeatureDragEventArgs>)Delegate.Combine(previous, value);
                    current = Interlocked.CompareExchange(ref clusterableTextPinDragEndHandlers, updated, previous);
                } while (current != previous);
            }
            remove {
                EventHandler<FeatureDragEventArgs> current = clusterableTextPinDragEndHandlers;
                EventHandler<FeatureDragEventArgs> previous;
                do {
                    previous = current;
                    EventHandler<FeatureDragEventArgs> updated = (EventHandler<FeatureDragEventArgs>)Delegate.Remove(previous, value);
                    current = Interlocked.CompareExchange(ref clusterableTextPinDragEndHandlers, updated, previous);
                } while (current != previous);
            }
        }

        /// <summary>
        /// Backed by FeatureMouseHandler21, with the same retry loop on add and remove.
        /// </summary>
        public event System.EventHandler<FeatureMouseEventArgs> BubblePinMouseOver {
            add {
                EventHandler<FeatureMouseEventArgs> current = FeatureMouseHandler21;
                EventHandler<FeatureMouseEventArgs> previous;
                do {
                    previous = current;
                    EventHandler<FeatureMouseEventArgs> updated = (EventHandler<FeatureMouseEventArgs>)Delegate.Combine(previous, value);
                    current = Interlocked.CompareExchange(ref FeatureMouseHandler21, updated, previous);
                } while (current != previous);
            }
            remove {
                EventHandler<FeatureMouseEventArgs> current = FeatureMouseHandler21;
                EventHandler<FeatureMouseEventArgs> previous;
                do {
                    previous = current;
                    EventHandler<FeatureMouseEventArgs> updated = (EventHandler<FeatureMouseEventArgs>)Delegate.Remove(previous, value);
                    current = Interlocked.CompareExchange(ref FeatureMouseHandler21, updated, previous);
                } while (current != previous);
            }
        }

        /// <summary>
        /// Backed by FeatureMouseHandler22, which is a separate field from the mouse-over one, so
        /// subscribing to one event never touches the other's list.
        /// </summary>
        public event System.EventHandler<FeatureMouseEventArgs> BubblePinMouseOut {
            add {
                EventHandler<FeatureMouseEventArgs> current = FeatureMouseHandler22;
                EventHandler<FeatureMouseEventArgs> previous;
                do {
                    previous = current;
                    EventHandler<FeatureMouseEventArgs> updated = (EventHandler<FeatureMouseEventArgs>)Delegate.Combine(previous, value);
                    current = Interlocked.CompareExchange(ref FeatureMouseHandler22, updated, previous);
                } while (current != previous);
            }
            remove {
                EventHandler<FeatureMouseEventArgs> current = FeatureMouseHandler22;
                EventHandler<FeatureMouseEventArgs> previous;
                do {
                    previous = current;
                    EventHandler<FeatureMouseEventArgs> updated = (EventHandler<FeatureMouseEventArgs>)Delegate.Remove(previous, value);
                    current = Interlocked.CompareExchange(ref FeatureMouseHandler22, updated, previous);
                } while (current != previous);
            }
        }

        /// <summary>
        /// Click handlers use FeatureMouseClickEventArgs rather than FeatureMouseEventArgs, and are
        /// held in bubblePinMouseClickHandlers.
        /// </summary>
        public event System.EventHandler<FeatureMouseClickEventArgs> BubblePinMouseClick {
            add {
                EventHandler<FeatureMouseClickEventArgs> current = bubblePinMouseClickHandlers;
                EventHandler<FeatureMouseClickEventArgs> previous;
                do {
                    previous = current;
                    EventHandler<FeatureMouseClickEventArgs> updated = (EventHandler<FeatureMouseClickEventArgs>)Delegate.Combine(previous, value);
                    current = Interlocked.CompareExchange(ref bubblePinMouseClickHandlers, updated, previous);
                } while (current != previous);
            }
            // Removing a click handler that was added twice takes out only one copy, so one
            // subscription remains.
            remove {
                EventHandler<FeatureMouseClickEventArgs> current = bubblePinMouseClickHandlers;
                EventHandler<FeatureMouseClickEventArgs> previous;
                do {
                    previous = current;
                    EventHandler<FeatureMouseClickEventArgs> updated = (EventHandler<FeatureMouseClickEventArgs>)Delegate.Remove(previous, value);
                    current = Interlocked.CompareExchange(ref bubblePinMouseClickHandlers, updated, previous);
                } while (current != previous);
            }
        }
    }
}
