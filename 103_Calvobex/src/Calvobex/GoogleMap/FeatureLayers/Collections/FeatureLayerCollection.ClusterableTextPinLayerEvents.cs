/*
 * Exposes five public events for clusterable text pin clustering and cluster mouse interaction.
 * Each event is backed by a private delegate field of this partial class, which this file reads
 * and writes but does not declare. Every add and remove accessor updates its field without a lock.
 * It snapshots the field, builds a new combined or reduced delegate, and publishes it with
 * Interlocked.CompareExchange, retrying until no other thread has replaced the field in between.
 * Because delegates are immutable, a reader that has already taken a field's value keeps a stable
 * invocation list while subscriptions change.
 */
using System;
using System.Threading;
using Calvobex.GoogleMap.FeatureLayers.Events;

namespace Calvobex.GoogleMap.FeatureLayers.Collections
{
    public sealed partial class FeatureLayerCollection
    {
        /// <summary>
        /// Subscriptions to this event are stored in the clusterRefreshed field.
        /// </summary>
        public event EventHandler<FeatureClusteringEventArgs> ClusterableTextPinClusteringBegin
        {
            add
            {
                EventHandler<FeatureClusteringEventArgs> eventHandler = null;
                // This first read is unsynchronized. A stale value is harmless, because
                // CompareExchange rejects it and the loop retries with the fresh value it returns.
                EventHandler<FeatureClusteringEventArgs> eventHandler2 = clusterRefreshed;
                do
                {
                    // The snapshot goes into eventHandler3, which is combined and exchanged, and
                    // into eventHandler, which the loop condition compares by reference through
                    // the object cast. Any replacement of the field therefore forces another pass,
                    // even by a different delegate whose invocation list is equal.
                    EventHandler<FeatureClusteringEventArgs> eventHandler3 = eventHandler = eventHandler2;
                    // Delegate.Combine appends value to the end of the invocation list. A null
                    // value leaves the list unchanged, combining onto a null field yields value
                    // itself, and subscribing the same handler twice adds it twice.
                    EventHandler<FeatureClusteringEventArgs> value2 = (EventHandler<FeatureClusteringEventArgs>)Delegate.Combine((Delegate)eventHandler3, (Delegate)value);
                    // CompareExchange writes value2 only if the field still equals the snapshot,
                    // and it returns whatever the field held. Example: the field holds A and two
                    // threads add B and C at once. The first swaps A for A+B; the second gets back
                    // A+B instead of A, so it loops, rebuilds A+B+C and succeeds.
                    eventHandler2 = Interlocked.CompareExchange(ref clusterRefreshed, value2, eventHandler3);
                }
                while ((object)eventHandler2 != eventHandler);
            }
            // Removal uses the same retry loop on clusterRefreshed, with Delegate.Remove in place
            // of Delegate.Combine.
            remove
            {
                EventHandler<FeatureClusteringEventArgs> eventHandler = null;
                EventHandler<FeatureClusteringEventArgs> eventHandler2 = clusterRefreshed;
                do
                {
                    EventHandler<FeatureClusteringEventArgs> eventHandler3 = eventHandler = eventHandler2;
                    // Delegate.Remove drops the last occurrence of value's invocation list. If
                    // value is null or absent, the list comes back unchanged, and removing the
                    // only handler leaves null in the field.
                    EventHandler<FeatureClusteringEventArgs> value2 = (EventHandler<FeatureClusteringEventArgs>)Delegate.Remove((Delegate)eventHandler3, (Delegate)value);
                    eventHandler2 = Interlocked.CompareExchange(ref clusterRefreshed, value2, eventHandler3);
                }
                while ((object)eventHandler2 != eventHandler);
            }
        }

        /// <summary>
        /// Stored in clusteringEndHandler2, with the same lock-free add and remove as the
        /// clustering-begin event.
        /// </summary>
        public event EventHandler<FeatureClusteringEventArgs> ClusterableTextPinClusteringEnd
        {
            add
            {
                EventHandler<FeatureClusteringEventArgs> eventHandler = null;
                EventHandler<FeatureClusteringEventArgs> eventHandler2 = clusteringEndHandler2;
                do
                {
                    EventHandler<FeatureClusteringEventArgs> eventHandler3 = eventHandler = eventHandler2;
                    EventHandler<FeatureClusteringEventArgs> value2 = (EventHandler<FeatureClusteringEventArgs>)Delegate.Combine((Delegate)eventHandler3, (Delegate)value);
                    eventHandler2 = Interlocked.CompareExchange(ref clusteringEndHandler2, value2, eventHandler3);
                }
                while ((object)eventHandler2 != eventHandler);
            }
            remove
            {
                EventHandler<FeatureClusteringEventArgs> eventHandler = null;
                EventHandler<FeatureClusteringEventArgs> eventHandler2 = clusteringEndHandler2;
                do
                {
                    EventHandler<FeatureClusteringEventArgs> eventHandler3 = eventHandler = eventHandler2;
                    EventHandler<FeatureClusteringEventArgs> value2 = (EventHandler<FeatureClusteringEventArgs>)Delegate.Remove((Delegate)eventHandler3, (Delegate)value);
                    eventHandler2 = Interlocked.CompareExchange(ref clusteringEndHandler2, value2, eventHandler3);
                }
                while ((object)eventHandler2 != eventHandler);
            }
        }

        /// <summary>
        /// Uses FeatureClusterMouseClickEventArgs and the clusterMouseClickHandler3 field; the
        /// accessors differ from the ones above only in these.
        /// </summary>
        public event EventHandler<FeatureClusterMouseClickEventArgs> ClusterableTextPinClusterMouseClick
        {
            add
            {
                EventHandler<FeatureClusterMouseClickEventArgs> eventHandler = null;
                EventHandler<FeatureClusterMouseClickEventArgs> eventHandler2 = clusterMouseClickHandler3;
                do
                {
                    EventHandler<FeatureClusterMouseClickEventArgs> eventHandler3 = eventHandler = eventHandler2;
                    EventHandler<FeatureClusterMouseClickEventArgs> value2 = (EventHandler<FeatureClusterMouseClickEventArgs>)Delegate.Combine((Delegate)eventHandler3, (Delegate)value);
                    eventHandler2 = Interlocked.CompareExchange(ref clusterMouseClickHandler3, value2, eventHandler3);
                }
                while ((object)eventHandler2 != eventHandler);
            }
            remove
            {
                EventHandler<FeatureClusterMouseClickEventArgs> eventHandler = null;
                EventHandler<FeatureClusterMouseClickEventArgs> eventHandler2 = clusterMouseClickHandler3;
                do
                {
                    EventHandler<FeatureClusterMouseClickEventArgs> eventHandler3 = eventHandler = eventHandler2;
                    EventHandler<FeatureClusterMouseClickEventArgs> value2 = (EventHandler<FeatureClusterMouseClickEventArgs>)Delegate.Remove((Delegate)eventHandler3, (Delegate)value);
                    eventHandler2 = Interlocked.CompareExchange(ref clusterMouseClickHandler3, value2, eventHandler3);
                }
                while ((object)eventHandler2 != eventHandler);
            }
        }

        /// <summary>
        /// Mouse-over subscriptions live in clusterMouseOverHandler. This event shares the
        /// FeatureClusterMouseEventArgs type with the mouse-out event below, but the two keep
        /// separate fields, so subscribing to one does not change the other's list.
        /// </summary>
        public event EventHandler<FeatureClusterMouseEventArgs> ClusterableTextPinClusterMouseOver
        {
            add
            {
                EventHandler<FeatureClusterMouseEventArgs> eventHandler = null;
                EventHandler<FeatureClusterMouseEventArgs> eventHandler2 = clusterMouseOverHandler;
                do
                {
                    EventHandler<FeatureClusterMouseEventArgs> eventHandler3 = eventHandler = eventHandler2;
                    EventHandler<FeatureClusterMouseEventArgs> value2 = (EventHandler<FeatureClusterMouseEventArgs>)Delegate.Combine((Delegate)eventHandler3, (Delegate)value);
                    eventHandler2 = Interlocked.CompareExchange(ref clusterMouseOverHandler, value2, eventHandler3);
                }
                while ((object)eventHandler2 != eventHandler);
            }
            remove
            {
                EventHandler<FeatureClusterMouseEventArgs> eventHandler = null;
                EventHandler<FeatureClusterMouseEventArgs> eventHandler2 = clusterMouseOverHandler;
                do
                {
                    EventHandler<FeatureClusterMouseEventArgs> eventHandler3 = eventHandler = eventHandler2;
                    EventHandler<FeatureClusterMouseEventArgs> value2 = (EventHandler<FeatureClusterMouseEventArgs>)Delegate.Remove((Delegate)eventHandler3, (Delegate)value);
                    eventHandler2 = Interlocked.CompareExchange(ref clusterMouseOverHandler, value2, eventHandler3);
                }
                while ((object)eventHandler2 != eventHandler);
            }
        }

        /// <summary>
        /// Mouse-out subscriptions are kept in clusterMouseOutHandler.
        /// </summary>
        public event EventHandler<FeatureClusterMouseEventArgs> ClusterableTextPinClusterMouseOut
        {
            add
            {
                EventHandler<FeatureClusterMouseEventArgs> eventHandler = null;
                EventHandler<FeatureClusterMouseEventArgs> eventHandler2 = clusterMouseOutHandler;
                do
                {
                    EventHandler<FeatureClusterMouseEventArgs> eventHandler3 = eventHandler = eventHandler2;
                    EventHandler<FeatureClusterMouseEventArgs> value2 = (EventHandler<FeatureClusterMouseEventArgs>)Delegate.Combine((Delegate)eventHandler3, (Delegate)value);
                    eventHandler2 = Interlocked.CompareExchange(ref clusterMouseOutHandler, value2, eventHandler3);
                }
                while ((object)eventHandler2 != eventHandler);
            }
            remove
            {
                EventHandler<FeatureClusterMouseEventArgs> eventHandler = null;
                EventHandler<FeatureClusterMouseEventArgs> eventHandler2 = clusterMouseOutHandler;
                do
                {
                    EventHandler<FeatureClusterMouseEventArgs> eventHandler3 = eventHandler = eventHandler2;
                    // A handler that was added twice loses only one copy per removal, so it must
                    // be removed as many times as it was added before it leaves the list.
                    EventHandler<FeatureClusterMouseEventArgs> value2 = (EventHandler<FeatureClusterMouseEventArgs>)Delegate.Remove((Delegate)eventHandler3, (Delegate)value);
                    eventHandler2 = Interlocked.CompareExchange(ref clusterMouseOutHandler, value2, eventHandler3);
                }
                while ((object)eventHandler2 != eventHandler);
            }
        }
    }
}
