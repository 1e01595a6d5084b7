/*
 * Exposes dot-pin mouse and drag events on the collection by forwarding each add and remove to a
 * backing delegate field of the class.
 */
using System;
using Calvobex.GoogleMap.FeatureLayers.Events;

namespace Calvobex.GoogleMap.FeatureLayers.Collections
{
    public sealed partial class FeatureLayerCollection
    {
        /// <summary>
        /// Handlers go into FeatureMouseHandler09, so invoking that field raises this event;
        /// removing a handler never added leaves the field unchanged.
        /// </summary>
        public event EventHandler<FeatureMouseEventArgs> DotPinMouseOver
        {
            add => FeatureMouseHandler09 += value;
            remove => FeatureMouseHandler09 -= value;
        }

        /// <summary>
        /// Stored in FeatureMouseHandler10, so this event is raised through that field.
        /// </summary>
        public event EventHandler<FeatureMouseEventArgs> DotPinMouseOut
        {
            add => FeatureMouseHandler10 += value;
            remove => FeatureMouseHandler10 -= value;
        }

        public event EventHandler<FeatureMouseClickEventArgs> DotPinMouseClick
        {
            add => dotPinMouseClickHandler += value;
            remove => dotPinMouseClickHandler -= value;
        }

        public event EventHandler<FeatureMouseDoubleClickEventArgs> DotPinMouseDoubleClick
        {
            add => dotPinMouseDoubleClickHandler += value;
            remove => dotPinMouseDoubleClickHandler -= value;
        }

        /// <summary>
        /// Handlers combine in dotPinDragStartHandler and run in the order they were added.
        /// </summary>
        public event EventHandler<FeatureDragEventArgs> DotPinDragStart
        {
            add => dotPinDragStartHandler += value;
            remove => dotPinDragStartHandler -= value;
        }
    }
}
