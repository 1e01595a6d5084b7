/*
 * Exposes five polygon pointer and drag events on the feature layer collection, each stored in its
 * own delegate field that add and remove update without a lock. Every accessor reads the field,
 * builds a new invocation list with Delegate.Combine or Delegate.Remove, and publishes it with
 * Interlocked.CompareExchange only if the field still holds what was read; otherwise it retries
 * with the newer value. Handlers subscribed from several threads at once are therefore all kept.
 */
using System;
using System.Collections.Generic;
using System.Threading;

using Calvobex.GoogleMap.FeatureLayers.Events;

namespace Calvobex.GoogleMap.FeatureLayers.Collections
{
    public sealed partial class FeatureLayerCollection
    {
        public event EventHandler<FeatureMouseEventArgs> PolygonMouseOver
        {
            add
            {
                // Snapshot of the field; if another thread replaces it before the exchange, the
                // loop detects the mismatch and starts over from the newer value.
                EventHandler<FeatureMouseEventArgs> current = featureMouseEvent11;
                EventHandler<FeatureMouseEventArgs> previous;
                do
                {
                    previous = current;
                    // Combine returns a new delegate and leaves previous unchanged. Combining with
                    // a null field yields value itself, and a null value leaves the list as it
                    // was.
                    EventHandler<FeatureMouseEventArgs> combined = (EventHandler<FeatureMouseEventArgs>)Delegate.Combine(previous, value);
                    // Stores combined only if the field still equals previous, and returns what
                    // the field held. Example: thread A reads null, thread B then stores handler
                    // X, so A's exchange returns X instead of null; A loops, combines onto X and
                    // stores both rather than losing X.
                    current = Interlocked.CompareExchange(ref featureMouseEvent11, combined, previous);
                }
                while (current != previous);
            }
            remove
            {
                // Removal uses the same read, rebuild and compare-and-swap cycle as add.
                EventHandler<FeatureMouseEventArgs> current = featureMouseEvent11;
                EventHandler<FeatureMouseEventArgs> previous;
                do
                {
                    previous = current;
                    // Remove drops the last occurrence of value from the list. If value is not
                    // subscribed the same list comes back, and removing the only handler yields
                    // null.
                    EventHandler<FeatureMouseEventArgs> reduced = (EventHandler<FeatureMouseEventArgs>)Delegate.Remove(previous, value);
                    current = Interlocked.CompareExchange(ref featureMouseEvent11, reduced, previous);
                }
                while (current != previous);
            }
        }

        /// <summary>
        /// Click subscribers live in featureMouseClickEvent12, independent of the mouse-over list.
        /// </summary>
        public event EventHandler<FeatureMouseClickEventArgs> PolygonMouseClick
        {
            add
            {
                EventHandler<FeatureMouseClickEventArgs> current = featureMouseClickEvent12;
                EventHandler<FeatureMouseClickEventArgs> previous;
                do
                {
                    previous = current;
                    EventHandler<FeatureMouseClickEventArgs> combined = (EventHandler<FeatureMouseClickEventArgs>)Delegate.Combine(previous, value);
                    // Publishes the combined click list only if no other thread has changed the
                    // field since it was read.
                    current = Interlocked.CompareExchange(ref featureMouseClickEvent12, combined, previous);
                }
                while (current != previous);
            }
            remove
            {
                EventHandler<FeatureMouseClickEventArgs> current = featureMouseClickEvent12;
                EventHandler<FeatureMouseClickEventArgs> previous;
                do
                {
                    previous = current;
                    EventHandler<FeatureMouseClickEventArgs> reduced = (EventHandler<FeatureMouseClickEventArgs>)Delegate.Remove(previous, value);
                    // Returns the field's prior content; a mismatch with previous means a
                    // concurrent change, so the removal is recomputed.
                    current = Interlocked.CompareExchange(ref featureMouseClickEvent12, reduced, previous);
                }
                while (current != previous);
            }
        }

        /// <summary>
        /// Double-click handlers use their own field, so subscribing here does not also subscribe
        /// to single clicks.
        /// </summary>
        public event EventHandler<FeatureMouseDoubleClickEventArgs> PolygonMouseDoubleClick
        {
            add
            {
                EventHandler<FeatureMouseDoubleClickEventArgs> current = featureMouseDoubleClickEvent13;
                EventHandler<FeatureMouseDoubleClickEventArgs> previous;
                do
                {
                    previous = current;
                    EventHandler<FeatureMouseDoubleClickEventArgs> combined = (EventHandler<FeatureMouseDoubleClickEventArgs>)Delegate.Combine(previous, value);
                    // Compare-and-swap on featureMouseDoubleClickEvent13; retried until the field
                    // still holds the snapshot it started from.
                    current = Interlocked.CompareExchange(ref featureMouseDoubleClickEvent13, combined, previous);
                }
                while (current != previous);
            }
            remove
            {
                EventHandler<FeatureMouseDoubleClickEventArgs> current = featureMouseDoubleClickEvent13;
                EventHandler<FeatureMouseDoubleClickEventArgs> previous;
                do
                {
                    previous = current;
                    EventHandler<FeatureMouseDoubleClickEventArgs> reduced = (EventHandler<FeatureMouseDoubleClickEventArgs>)Delegate.Remove(previous, value);
                    current = Interlocked.CompareExchange(ref featureMouseDoubleClickEvent13, reduced, previous);
                }
                while (current != previous);
            }
        }

        /// <summary>
        /// PolygonDragStart and PolygonDrag share an argument type but keep separate fields, 14 and
        /// 15, so a handler added to one never runs for the other.
        /// </summary>
        public event EventHandler<FeatureDragEventArgs> PolygonDragStart
        {
            add
            {
                EventHandler<FeatureDragEventArgs> current = featureDragEvent14;
                EventHandler<FeatureDragEventArgs> previous;
                do
                {
                    previous = current;
                    EventHandler<FeatureDragEventArgs> combined = (EventHandler<FeatureDragEventArgs>)Delegate.Combine(previous, value);
                    current = Interlocked.CompareExchange(ref featureDragEvent14, combined, previous);
                }
                while (current != previous);
            }
            remove
            {
                EventHandler<FeatureDragEventArgs> current = featureDragEvent14;
                EventHandler<FeatureDragEventArgs> previous;
                do
                {
                    previous = current;
                    EventHandler<FeatureDragEventArgs> reduced = (EventHandler<FeatureDragEventArgs>)Delegate.Remove(previous, value);
                    // Loops until the reduced drag-start list is stored over the exact value it
                    // was built from.
                    current = Interlocked.CompareExchange(ref featureDragEvent14, reduced, previous);
                }
                while (current != previous);
            }
        }

        /// <summary>
        /// Continuous drag handlers are kept in featureDragEvent15.
        /// </summary>
        public event EventHandler<FeatureDragEventArgs> PolygonDrag
        {
            add
            {
                EventHandler<FeatureDragEventArgs> current = featureDragEvent15;
                EventHandler<FeatureDragEventArgs> previous;
                do
                {
                    previous = current;
                    EventHandler<FeatureDragEventArgs> combined = (EventHandler<FeatureDragEventArgs>)Delegate.Combine(previous, value);
                    current = Interlocked.CompareExchange(ref featureDragEvent15, combined, previous);
                }
                while (current != previous);
            }
            remove
            {
                EventHandler<FeatureDragEventArgs> current = featureDragEvent15;
                EventHandler<FeatureDragEventArgs> previous;
                do
                {
                    previous = current;
                    EventHandler<FeatureDragEventArgs> reduced = (EventHandler<FeatureDragEventArgs>)Delegate.Remove(previous, value);
                    // Last removal swap; ends when no other thread touched featureDragEvent15
                    // between the read and the exchange.
                    current = Interlocked.CompareExchange(ref featureDragEvent15, reduced, previous);
                }
                while (current != previous);
            }
        }
    }
}
