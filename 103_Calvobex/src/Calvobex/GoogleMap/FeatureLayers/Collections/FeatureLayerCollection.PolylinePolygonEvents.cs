/*
 * Declares five public events on FeatureLayerCollection: three polyline drag events carrying
 * FeatureDragEventArgs and two polygon mouse events carrying FeatureMouseEventArgs, each with its
 * own private delegate field. Every add and remove accessor updates its field the same lock-free
 * way. It reads the current delegate, builds a new combined or reduced delegate, and publishes it
 * with Interlocked.CompareExchange, retrying until no other thread has changed the field in
 * between. Threads can therefore subscribe and unsubscribe at the same time without losing each
 * other's handlers.
 */
#region Using Directives

using Calvobex.GoogleMap.FeatureLayers.Events;
using System;
using System.Collections.Generic;
using System.Threading;

#endregion Using Directives

namespace Calvobex.GoogleMap.FeatureLayers.Collections
{
    public sealed partial class FeatureLayerCollection
    {
        #region Events

        #region Polyline event constructors
        #region PolylineDragStart events

        /// <summary>
        /// PolylineDragStart subscribers live in featureDragEvent6. Each update swaps in a whole
        /// new delegate, so a reader of that field sees either the old or the new invocation list,
        /// never a half-built one.
        /// </summary>
        public event EventHandler<FeatureDragEventArgs> PolylineDragStart
        {
            add
            {
                // eventHandler is the snapshot this attempt builds on, and eventHandler2 is the
                // latest value seen in the field, seeded here by one plain read.
                EventHandler<FeatureDragEventArgs> eventHandler = null;
                EventHandler<FeatureDragEventArgs> eventHandler2 = this.featureDragEvent6;
                do
                {
                    eventHandler = eventHandler2;
                    EventHandler<FeatureDragEventArgs> value2 = (EventHandler<FeatureDragEventArgs>)value;
                    // Delegate.Combine leaves the snapshot untouched and returns a new delegate.
                    // If the field is null, the result is just value, and if value is null, the
                    // snapshot comes back unchanged.
                    EventHandler<FeatureDragEventArgs> value3 = (EventHandler<FeatureDragEventArgs>)Delegate.Combine(eventHandler, value2);
                    // CompareExchange writes value3 only if the field still equals the snapshot,
                    // and it returns what the field held. For example, this thread reads A and
                    // builds A+B, but another thread stores A+C first. The call returns A+C, which
                    // differs from A, so the loop repeats and builds A+C+B instead of dropping C.
                    eventHandler2 = Interlocked.CompareExchange(ref featureDragEvent6, value3, eventHandler);
                }
                while (eventHandler != eventHandler2);
            }
            remove
            {
                EventHandler<FeatureDragEventArgs> eventHandler = null;
                EventHandler<FeatureDragEventArgs> eventHandler2 = this.featureDragEvent6;
                do
                {
                    eventHandler = eventHandler2;
                    EventHandler<FeatureDragEventArgs> value2 = (EventHandler<FeatureDragEventArgs>)value;
                    // Delegate.Remove takes out the last occurrence of value's invocation list, so
                    // a handler added twice keeps one copy. Removing a handler that was never
                    // added leaves the list as it was, and removing the only handler leaves the
                    // field null.
                    EventHandler<FeatureDragEventArgs> value3 = (EventHandler<FeatureDragEventArgs>)Delegate.Remove(eventHandler, value2);
                    // A concurrent change makes the returned value differ from the snapshot, so
                    // the removal is recomputed against the newer list.
                    eventHandler2 = Interlocked.CompareExchange(ref featureDragEvent6, value3, eventHandler);
                }
                while (eventHandler != eventHandler2);
            }
        }

        #endregion PolylineDragStart events

        #region PolylineDrag events

        /// <summary>
        /// PolylineDrag repeats the PolylineDragStart loop but publishes into featureDragEvent7, so
        /// the two events keep separate subscriber lists.
        /// </summary>
        public event EventHandler<FeatureDragEventArgs> PolylineDrag
        {
            add
            {
                EventHandler<FeatureDragEventArgs> eventHandler = null;
                EventHandler<FeatureDragEventArgs> eventHandler2 = this.featureDragEvent7;
                do
                {
                    eventHandler = eventHandler2;
                    EventHandler<FeatureDragEventArgs> value2 = (EventHandler<FeatureDragEventArgs>)value;
                    EventHandler<FeatureDragEventArgs> value3 = (EventHandler<FeatureDragEventArgs>)Delegate.Combine(eventHandler, value2);
                    // When no other thread touched featureDragEvent7, the loop ends after one
                    // pass. Contention only costs extra passes, not a lost handler.
                    eventHandler2 = Interlocked.CompareExchange(ref featureDragEvent7, value3, eventHandler);
                }
                while (eventHandler != eventHandler2);
            }
            remove
            {
                EventHandler<FeatureDragEventArgs> eventHandler = null;
                EventHandler<FeatureDragEventArgs> eventHandler2 = this.featureDragEvent7;
                do
                {
                    eventHandler = eventHandler2;
                    EventHandler<FeatureDragEventArgs> value2 = (EventHandler<FeatureDragEventArgs>)value;
                    EventHandler<FeatureDragEventArgs> value3 = (EventHandler<FeatureDragEventArgs>)Delegate.Remove(eventHandler, value2);
                    // The same retry rule applies to removal from featureDragEvent7.
                    eventHandler2 = Interlocked.CompareExchange(ref featureDragEvent7, value3, eventHandler);
                }
                while (eventHandler != eventHandler2);
            }
        }

        #endregion PolylineDrag events

        #region PolylineDragEnd events

        /// <summary>
        /// PolylineDragEnd keeps its subscribers in dragHandler rather than a numbered field, so
        /// handlers added here are reachable only through dragHandler.
        /// </summary>
        public event EventHandler<FeatureDragEventArgs> PolylineDragEnd
        {
            add
            {
                EventHandler<FeatureDragEventArgs> eventHandler = null;
                EventHandler<FeatureDragEventArgs> eventHandler2 = this.dragHandler;
                do
                {
                    eventHandler = eventHandler2;
                    EventHandler<FeatureDragEventArgs> value2 = (EventHandler<FeatureDragEventArgs>)value;
                    EventHandler<FeatureDragEventArgs> value3 = (EventHandler<FeatureDragEventArgs>)Delegate.Combine(eventHandler, value2);
                    // Retries on dragHandler follow the same compare-and-retry rule as the other
                    // events.
                    eventHandler2 = Interlocked.CompareExchange(ref dragHandler, value3, eventHandler);
                }
                while (eventHandler != eventHandler2);
            }
            remove
            {
                EventHandler<FeatureDragEventArgs> eventHandler = null;
                EventHandler<FeatureDragEventArgs> eventHandler2 = this.dragHandler;
                do
                {
                    eventHandler = eventHandler2;
                    EventHandler<FeatureDragEventArgs> value2 = (EventHandler<FeatureDragEventArgs>)value;
                    EventHandler<FeatureDragEventArgs> value3 = (EventHandler<FeatureDragEventArgs>)Delegate.Remove(eventHandler, value2);
                    // Removing from dragHandler uses the same last-occurrence rule as the other
                    // remove accessors.
                    eventHandler2 = Interlocked.CompareExchange(ref dragHandler, value3, eventHandler);
                }
                while (eventHandler != eventHandler2);
            }
        }

        #endregion PolylineDragEnd events
        #endregion Polyline event constructors

        #region Polygon event constructors
        #region PolygonMouseMove events

        /// <summary>
        /// PolygonMouseMove works like the drag events but with FeatureMouseEventArgs, storing its
        /// handlers in featureMouseEvent9.
        /// </summary>
        public event EventHandler<FeatureMouseEventArgs> PolygonMouseMove
        {
            add
            {
                EventHandler<FeatureMouseEventArgs> eventHandler = null;
                EventHandler<FeatureMouseEventArgs> eventHandler2 = this.featureMouseEvent9;
                do
                {
                    eventHandler = eventHandler2;
                    EventHandler<FeatureMouseEventArgs> value2 = (EventHandler<FeatureMouseEventArgs>)value;
                    // Delegate.Combine casts back to the mouse-event handler type, since it
                    // returns a plain Delegate.
                    EventHandler<FeatureMouseEventArgs> value3 = (EventHandler<FeatureMouseEventArgs>)Delegate.Combine(eventHandler, value2);
                    // The snapshot comparison uses reference equality of delegates, so any newer
                    // list written by another thread forces a retry.
                    eventHandler2 = Interlocked.CompareExchange(ref featureMouseEvent9, value3, eventHandler);
                }
                while (eventHandler != eventHandler2);
            }
            remove
            {
                EventHandler<FeatureMouseEventArgs> eventHandler = null;
                EventHandler<FeatureMouseEventArgs> eventHandler2 = this.featureMouseEvent9;
                do
                {
                    eventHandler = eventHandler2;
                    EventHandler<FeatureMouseEventArgs> value2 = (EventHandler<FeatureMouseEventArgs>)value;
                    EventHandler<FeatureMouseEventArgs> value3 = (EventHandler<FeatureMouseEventArgs>)Delegate.Remove(eventHandler, value2);
                    // Removing the last PolygonMouseMove handler sets featureMouseEvent9 back to
                    // null.
                    eventHandler2 = Interlocked.CompareExchange(ref featureMouseEvent9, value3, eventHandler);
                }
                while (eventHandler != eventHandler2);
            }
        }

        #endregion PolygonMouseMove events

        #region PolygonMouseOut events

        /// <summary>
        /// PolygonMouseOut has its own list in featureMouseEvent10, separate from PolygonMouseMove,
        /// so subscribing to one never adds a handler to the other.
        /// </summary>
        public event EventHandler<FeatureMouseEventArgs> PolygonMouseOut
        {
            add
            {
                EventHandler<FeatureMouseEventArgs> eventHandler = null;
                EventHandler<FeatureMouseEventArgs> eventHandler2 = this.featureMouseEvent10;
                do
                {
                    eventHandler = eventHandler2;
                    EventHandler<FeatureMouseEventArgs> value2 = (EventHandler<FeatureMouseEventArgs>)value;
                    EventHandler<FeatureMouseEventArgs> value3 = (EventHandler<FeatureMouseEventArgs>)Delegate.Combine(eventHandler, value2);
                    // Adding the same handler twice stores it twice, and it will appear twice in
                    // the invocation list.
                    eventHandler2 = Interlocked.CompareExchange(ref featureMouseEvent10, value3, eventHandler);
                }
                while (eventHandler != eventHandler2);
            }
            remove
            {
                EventHandler<FeatureMouseEventArgs> eventHandler = null;
                EventHandler<FeatureMouseEventArgs> eventHandler2 = this.featureMouseEvent10;
                do
                {
                    eventHandler = eventHandler2;
                    EventHandler<FeatureMouseEventArgs> value2 = (EventHandler<FeatureMouseEventArgs>)value;
                    EventHandler<FeatureMouseEventArgs> value3 = (EventHandler<FeatureMouseEventArgs>)Delegate.Remove(eventHandler, value2);
                    // Removal from featureMouseEvent10 retries until the reduced list is published
                    // over the exact snapshot it was built from.
                    eventHandler2 = Interlocked.CompareExchange(ref featureMouseEvent10, value3, eventHandler);
                }
                while (eventHandler != eventHandler2);
            }
        }

        #endregion PolygonMouseOut events
        #endregion Polygon event contrusctors

        #endregion Events
    }
}
