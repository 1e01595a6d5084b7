using Calvobex.GoogleMap.Kml.Data;
using Calvobex.GoogleMap.Kml.Events;
using System;
using System.Collections.Generic;
using System.Linq;

namespace Calvobex.GoogleMap.Kml
{
    /// <summary> Provides access to and information on the collection of KML layers attached to a <see cref="HtmlGMap"/>. </summary>
    public sealed class KmlLayerCollection
    {
        #region Events

        /// <summary> Event raised when the status of a KML <see cref="KmlLayer"/> has been changed. </summary>
        public event EventHandler<KmlStatusChangedEventArgs> StatusChanged;

        /// <summary> Event raised when the default viewport of a KML <see cref="KmlLayer"/> is loaded. </summary>
        /// <remarks> Does not include the pushpins, and only includes <see cref="KmlLayer"/>s with the preserveViewport property set to false. </remarks>
        public event EventHandler<KmlDefaultViewportChangedEventArgs> DefaultViewportChanged;

        /// <summary> Event raised when a click occurs on a KML <see cref="KmlLayer"/>. </summary>
        public event EventHandler<KmlClickEventArgs> Click;

        #endregion Events

        internal ConnectivityMonitorBase Owner { get; private set; }

        internal Dictionary<string, KmlLayer> Layers { get; private set; }

        /// <summary> Gets the KML <see cref="KmlLayer"/> with the specified layerId. Returns null if not found. </summary>
        /// <param name="layerId"> The layerId of the KML <see cref="KmlLayer"/> to get. </param>
        public KmlLayer this[string layerId] => Layers.ContainsKey(layerId) ? Layers[layerId] : null;

        /// <summary> Creates a new instance of the <see cref="KmlLayerCollection"/> class. </summary>
        /// <param name="mapControl"> The <see cref="HtmlGMap"/> control in which the KML layers are being loaded in. </param>
        internal KmlLayerCollection(ConnectivityMonitorBase mapControl)
        {
            Owner = mapControl;
            // Layers are keyed by layerId with ordinal, case-sensitive comparison, so ids that
            // differ only in case count as separate layers.
            Layers = new Dictionary<string, KmlLayer>();
        }

        internal void RaiseStatusChanged(string layerId, KmlLayerStatusOption status)
        {
            // Store the new status before notifying, so handlers that read this[layerId] see it.
            // An unknown layerId throws KeyNotFoundException here, before any handler runs.
            Layers[layerId].Status = status;
            // With no subscribers the method returns without allocating event arguments, but the
            // status above is stored regardless.
            bool invokeRequired = StatusChanged != null;
            if (!invokeRequired) return;
            var eventArgs = new KmlStatusChangedEventArgs { LayerId = layerId, Status = status };
            StatusChanged.Invoke(this, eventArgs);
        }

        internal void RaiseDefaultViewportChanged(string layerId)
        {
            bool invokeRequired = DefaultViewportChanged != null;
            if (!invokeRequired) return;
            var eventArgs = new KmlDefaultViewportChangedEventArgs { LayerId = layerId };
            DefaultViewportChanged.Invoke(this, eventArgs);
        }

        internal void RaiseClick(string layerId, string mouseEvent)
        {
            bool invokeRequired = Click != null;
            if (!invokeRequired) return;
            // The mouse event arrives as a JSON string and is deserialized only when someone
            // subscribes to Click, so unsubscribed clicks cost no parsing.
            var eventArgs = new KmlClickEventArgs { LayerId = layerId, MouseEvent = JsonHelper.DeserializeJson<KmlMouseEvent>(mouseEvent) };
            Click.Invoke(this, eventArgs);
        }

        /// <summary> Removes the specified KML <see cref="KmlLayer"/> from the layer collection. </summary>
        /// <param name="layerId"> The layerId of the KML <see cref="KmlLayer"/> to remove. </param>
        public void Remove(string layerId)
        {
            // An unknown layerId is ignored, so Remove can be called more than once for the same
            // layer.
            bool invokeRequired = Layers.ContainsKey(layerId);
            if (!invokeRequired) return;
            KmlLayerCollectionExtensions.RemoveLayer(this, layerId);
        }

        /// <summary> Removes all KML <see cref="KmlLayer"/>s attached to the <see cref="HtmlGMap"/>. </summary>
        public void RemoveAll()
        {
            // Snapshot the keys first, because iterating Layers.Keys directly would throw if
            // RemoveLayer takes entries out of Layers during the loop. On an empty collection
            // nothing is removed.
            var keys = Layers.Keys.ToList();
            foreach (string key in keys)
            {
                KmlLayerCollectionExtensions.RemoveLayer(this, key);
            }
        }
    }
}
