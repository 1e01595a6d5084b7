/*
 * Declares public events on the feature layer collection so subscribers can follow a clusterable
 * icon pin through a drag, from its start to its end, and a pointer moving onto and off a text
 * pin.
 */
using System;
using System.Collections.Concurrent;
using Calvobex.GoogleMap.FeatureLayers.Events;

namespace Calvobex.GoogleMap.FeatureLayers.Collections
{
    public sealed partial class FeatureLayerCollection
    {
        #region Feature Event Handling

        public event EventHandler<FeatureDragEventArgs> ClusterableIconPinDragStart;

        public event EventHandler<FeatureDragEventArgs> ClusterableIconPinDrag;

        public event EventHandler<FeatureDragEventArgs> ClusterableIconPinDragEnd;

        /// <summary>
        /// Text pin events carry FeatureMouseEventArgs, not drag arguments.
        /// </summary>
        public event EventHandler<FeatureMouseEventArgs> TextPinMouseOver;

        public event EventHandler<FeatureMouseEventArgs> TextPinMouseOut;

        #endregion Feature Event Handling
    }
}
