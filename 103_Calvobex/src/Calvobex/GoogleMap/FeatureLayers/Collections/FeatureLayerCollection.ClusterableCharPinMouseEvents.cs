/*
 * Exposes click, double-click and drag-phase events for clusterable char pins, forwarding each add
 * and remove to a delegate field of the collection that code raising the event invokes.
 */
using System;
using Calvobex.GoogleMap.FeatureLayers.MarkerLayers;
using Calvobex.GoogleMap.FeatureLayers.Events;

namespace Calvobex.GoogleMap.FeatureLayers.Collections
{
    public sealed partial class FeatureLayerCollection
    {
        /// <summary>
        /// Subscribing the same handler twice makes it run twice per click; removing a handler that
        /// was never added leaves the field unchanged.
        /// </summary>
        public event EventHandler<FeatureMouseClickEventArgs> ClusterableCharPinMouseClick
        {
            add { featureMouseClickEvent66 += value; }
            remove { featureMouseClickEvent66 -= value; }
        }

        public event EventHandler<FeatureMouseDoubleClickEventArgs> ClusterableCharPinMouseDoubleClick
        {
            add { featureMouseDoubleClickEvent67 += value; }
            remove { featureMouseDoubleClickEvent67 -= value; }
        }

        public event EventHandler<FeatureDragEventArgs> ClusterableCharPinDragStart
        {
            add { dragStartHandler += value; }
            remove { dragStartHandler -= value; }
        }

        /// <summary>
        /// Each drag phase has its own field, so a handler added here does not run at drag start or
        /// drag end.
        /// </summary>
        public event EventHandler<FeatureDragEventArgs> ClusterableCharPinDrag
        {
            add { dragHandler2 += value; }
            remove { dragHandler2 -= value; }
        }

        public event EventHandler<FeatureDragEventArgs> ClusterableCharPinDragEnd
        {
            add { dragEndHandler += value; }
            remove { dragEndHandler -= value; }
        }
    }
}
