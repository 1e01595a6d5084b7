/*
 * Declares five events on the collection for marker double click, drag start, drag, drag end and
 * clustering begin, each with its own add and remove accessors that update a private delegate
 * field without taking a lock. Every accessor copies the field, builds a new combined or reduced
 * delegate from that copy, and publishes it with Interlocked.CompareExchange. If another thread
 * changed the field in between, it retries. The three drag events share FeatureDragEventArgs but
 * keep separate fields, so subscribing to one never subscribes to another.
 */
namespace Calvobex.GoogleMap.FeatureLayers.Collections
{
    using System;
    using System.Threading;
    using Calvobex.GoogleMap.FeatureLayers.Events;

    public sealed partial class FeatureLayerCollection
    {
        /// <summary>
        /// Event raised when an marker in this collection is double clicked
        /// </summary>
        public event EventHandler<FeatureMouseDoubleClickEventArgs> IconMouseDoubleClick
        {
            add
            {
                // Copy the current invocation list. It is null while there are no subscribers, and
                // Delegate.Combine treats null as an empty list.
                EventHandler<FeatureMouseDoubleClickEventArgs> current = featureMouseDoubleClickEvent36;
                EventHandler<FeatureMouseDoubleClickEventArgs> original;
                do
                {
                    original = current;
                    // Combine returns a new delegate and leaves the old one untouched, so no
                    // thread ever sees a half-built list. Adding the same handler twice puts it in
                    // the list twice, and a null value leaves the list unchanged.
                    var combined = (EventHandler<FeatureMouseDoubleClickEventArgs>)Delegate.Combine(original, value);
                    // CompareExchange stores combined only if the field still holds the copy, and
                    // it returns what the field held. Example: this thread copies null, but
                    // another thread stores H2 first. The exchange then fails and returns H2, so
                    // the loop runs again and stores H2 followed by this handler.
                    current = Interlocked.CompareExchange(ref featureMouseDoubleClickEvent36, combined, original);
                }
                while (current != original);
            }
            // Mirrors add, but shrinks the list instead of growing it.
            remove
            {
                EventHandler<FeatureMouseDoubleClickEventArgs> current = featureMouseDoubleClickEvent36;
                EventHandler<FeatureMouseDoubleClickEventArgs> original;
                do
                {
                    original = current;
                    // Remove takes out the last occurrence of the handler. A handler that was
                    // never added leaves the list as it is, and removing the only handler yields
                    // null.
                    var reduced = (EventHandler<FeatureMouseDoubleClickEventArgs>)Delegate.Remove(original, value);
                    // Same retry rule as adding: if another thread changed the list, the loop runs
                    // again with the fresh list, so neither thread's update is lost.
                    current = Interlocked.CompareExchange(ref featureMouseDoubleClickEvent36, reduced, original);
                }
                while (current != original);
            }
        }

        /// <summary>
        /// Event raised when marker dragging starts
        /// </summary>
        public event EventHandler<FeatureDragEventArgs> IconDragStart
        {
            // Same compare-and-retry pattern as IconMouseDoubleClick, applied to
            // featureDragEvent37.
            add
            {
                EventHandler<FeatureDragEventArgs> current = featureDragEvent37;
                EventHandler<FeatureDragEventArgs> original;
                do
                {
                    original = current;
                    var combined = (EventHandler<FeatureDragEventArgs>)Delegate.Combine(original, value);
                    current = Interlocked.CompareExchange(ref featureDragEvent37, combined, original);
                }
                while (current != original);
            }
            // Removes from featureDragEvent37 only, leaving IconDrag and IconDragEnd subscribers
            // in place.
            remove
            {
                EventHandler<FeatureDragEventArgs> current = featureDragEvent37;
                EventHandler<FeatureDragEventArgs> original;
                do
                {
                    original = current;
                    var reduced = (EventHandler<FeatureDragEventArgs>)Delegate.Remove(original, value);
                    current = Interlocked.CompareExchange(ref featureDragEvent37, reduced, original);
                }
                while (current != original);
            }
        }

        /// <summary>
        /// Event raised while a marker is being dragged
        /// </summary>
        public event EventHandler<FeatureDragEventArgs> IconDrag
        {
            // Uses featureDragEvent38, so handlers added here are kept apart from IconDragStart
            // and IconDragEnd.
            add
            {
                EventHandler<FeatureDragEventArgs> current = featureDragEvent38;
                EventHandler<FeatureDragEventArgs> original;
                do
                {
                    original = current;
                    var combined = (EventHandler<FeatureDragEventArgs>)Delegate.Combine(original, value);
                    current = Interlocked.CompareExchange(ref featureDragEvent38, combined, original);
                }
                while (current != original);
            }
            // Retries until the reduced list replaces the copy it was built from.
            remove
            {
                EventHandler<FeatureDragEventArgs> current = featureDragEvent38;
                EventHandler<FeatureDragEventArgs> original;
                do
                {
                    original = current;
                    var reduced = (EventHandler<FeatureDragEventArgs>)Delegate.Remove(original, value);
                    current = Interlocked.CompareExchange(ref featureDragEvent38, reduced, original);
                }
                while (current != original);
            }
        }

        /// <summary>
        /// Event raised when marker dragging ends
        /// </summary>
        public event EventHandler<FeatureDragEventArgs> IconDragEnd
        {
            // Uses featureDragEvent39 with the same lock-free loop.
            add
            {
                EventHandler<FeatureDragEventArgs> current = featureDragEvent39;
                EventHandler<FeatureDragEventArgs> original;
                do
                {
                    original = current;
                    var combined = (EventHandler<FeatureDragEventArgs>)Delegate.Combine(original, value);
                    current = Interlocked.CompareExchange(ref featureDragEvent39, combined, original);
                }
                while (current != original);
            }
            // Removing a handler that is not subscribed writes back the same list, and the loop
            // ends at once.
            remove
            {
                EventHandler<FeatureDragEventArgs> current = featureDragEvent39;
                EventHandler<FeatureDragEventArgs> original;
                do
                {
                    original = current;
                    var reduced = (EventHandler<FeatureDragEventArgs>)Delegate.Remove(original, value);
                    current = Interlocked.CompareExchange(ref featureDragEvent39, reduced, original);
                }
                while (current != original);
            }
        }

        /// <summary>
        /// Event raised when markers start clustering
        /// </summary>
        /// <remarks> This is a clusterable feature only </remarks>
        public event EventHandler<FeatureClusteringEventArgs> ClusterableIconClusteringBegin
        {
            // Backed by the field clusterSelected, which is updated with the same
            // compare-and-retry loop.
            add
            {
                EventHandler<FeatureClusteringEventArgs> current = clusterSelected;
                EventHandler<FeatureClusteringEventArgs> original;
                do
                {
                    original = current;
                    var combined = (EventHandler<FeatureClusteringEventArgs>)Delegate.Combine(original, value);
                    // Publishes only if clusterSelected is unchanged since the copy. Otherwise the
                    // returned value becomes the next copy.
                    current = Interlocked.CompareExchange(ref clusterSelected, combined, original);
                }
                while (current != original);
            }
            // Mirrors add for clusterSelected.
            remove
            {
                EventHandler<FeatureClusteringEventArgs> current = clusterSelected;
                EventHandler<FeatureClusteringEventArgs> original;
                do
                {
                    original = current;
                    var reduced = (EventHandler<FeatureClusteringEventArgs>)Delegate.Remove(original, value);
                    // The loop ends once the exchange returns the copy, which means this removal
                    // was stored.
                    current = Interlocked.CompareExchange(ref clusterSelected, reduced, original);
                }
                while (current != original);
            }
        }
    }
}
