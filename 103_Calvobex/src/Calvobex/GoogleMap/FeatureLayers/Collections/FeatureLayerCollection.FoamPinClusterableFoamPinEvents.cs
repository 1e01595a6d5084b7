/*
 * Five drag and clustering events keep their subscribers in delegate fields of the partial class,
 * and each add or remove accessor passes the matching field by reference to one of two shared
 * helpers. The helpers swap in a new combined or reduced delegate without taking a lock.
 */
using System;
using System.Threading;
using Calvobex.GoogleMap.FeatureLayers.Events;

namespace Calvobex.GoogleMap.FeatureLayers.Collections
{
    public sealed partial class FeatureLayerCollection
    {
        public event EventHandler<FeatureDragEventArgs> FoamPinDragStart
        {
            add { AddHandler(ref featureDragEvent151, value); }
            remove { RemoveHandler(ref featureDragEvent151, value); }
        }

        public event EventHandler<FeatureDragEventArgs> FoamPinDrag
        {
            add { AddHandler(ref featureDragEvent152, value); }
            remove { RemoveHandler(ref featureDragEvent152, value); }
        }

        public event EventHandler<FeatureDragEventArgs> FoamPinDragEnd
        {
            add { AddHandler(ref featureDragEvent153, value); }
            remove { RemoveHandler(ref featureDragEvent153, value); }
        }

        public event EventHandler<FeatureClusteringEventArgs> ClusterableFoamPinClusteringBegin
        {
            add { AddHandler(ref clusterCollapsed, value); }
            remove { RemoveHandler(ref clusterCollapsed, value); }
        }

        public event EventHandler<FeatureClusteringEventArgs> ClusterableFoamPinClusteringEnd
        {
            add { AddHandler(ref clusterableFoamPinClusteringEndHandler, value); }
            remove { RemoveHandler(ref clusterableFoamPinClusteringEndHandler, value); }
        }

        private static void AddHandler<TArgs>(ref EventHandler<TArgs> field, EventHandler<TArgs> value)
        {
            // The loop builds a new delegate from a snapshot and stores it only if the field still
            // holds that snapshot. If another thread changed the field first, CompareExchange
            // returns the newer value and the loop retries with it, so no subscription is lost.
            EventHandler<TArgs> current = field;
            EventHandler<TArgs> original;
            do
            {
                original = current;
                EventHandler<TArgs> combined = (EventHandler<TArgs>)Delegate.Combine(original, value);
                current = Interlocked.CompareExchange(ref field, combined, original);
            }
            while ((object)current != (object)original);
        }

        private static void RemoveHandler<TArgs>(ref EventHandler<TArgs> field, EventHandler<TArgs> value)
        {
            EventHandler<TArgs> current = field;
            EventHandler<TArgs> original;
            do
            {
                original = current;
                // Removing a handler that was never added returns the original unchanged, so the
                // exchange succeeds at once. Removing the last handler leaves the field null.
                EventHandler<TArgs> reduced = (EventHandler<TArgs>)Delegate.Remove(original, value);
                current = Interlocked.CompareExchange(ref field, reduced, original);
            }
            while ((object)current != (object)original);
        }
    }
}
