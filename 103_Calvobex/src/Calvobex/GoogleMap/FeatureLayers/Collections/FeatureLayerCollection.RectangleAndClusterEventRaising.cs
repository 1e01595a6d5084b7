/*
 * Turns raw callback values (pixel offsets, coordinates, layer ids and integer type codes) into
 * typed events on the feature layer collection. Pointer offsets are truncated to an integer Point
 * and latitude/longitude are wrapped in a LatLng. For rectangle layers, the reported
 * southwest/northeast corners are written into that layer's stored bounds before any drag event is
 * raised, so handlers read the new bounds. Clustering callbacks carry an integer that is cast to
 * FeatureLayerTypeOption, which selects the layer lookup and the event to raise. SetLayerClusters
 * replaces a layer's cluster list from a JSON array and then raises the matching event; the event
 * is raised even when no layer is found.
 */
using Calvobex.GoogleMap.DisplaySettings;
using Calvobex.GoogleMap.DisplaySettings.GUI.FeatureLayers;
using Calvobex.GoogleMap.FeatureLayers.Events;
using Calvobex.GoogleMap.FeatureLayers.FeatureLayerMarkers;
using Calvobex.GoogleMap.FeatureLayers.GeoJsonLayers;
using Calvobex.GoogleMap.FeatureLayers.GridCoverages;
using Calvobex.GoogleMap.FeatureLayers.HeatmapLayers;
using Calvobex.GoogleMap.FeatureLayers.MarkerLayers;
using Calvobex.GoogleMap.FeatureLayers.RasterLayers;
using Calvobex.GoogleMap.Features.Clusters;
using Calvobex.GoogleMap.GeoData;
using System.Collections.Generic;
using System.Drawing;

namespace Calvobex.GoogleMap.FeatureLayers.Collections
{
    /// <summary>
    /// The class that represents feature layer collection.
    /// </summary>
    public sealed partial class FeatureLayerCollection
    {
        /// <summary>
        /// Raises the double-click event from raw callback values; the casts to int truncate toward
        /// zero, so x = 12.9 and y = -3.7 become the point (12, -3).
        /// </summary>
        internal void RaiseMouseDoubleClick(string layerId, int featureId, double x, double y, 
            double lat, double lng)
        {
            // Returns before building any arguments when no handler is attached.
            if (featureMouseDoubleClickEvent29 == null)
                return;
            Point location = new Point((int)x, (int)y);
            LatLng position = new LatLng(lat, lng);
            featureMouseDoubleClickEvent29(this, new FeatureMouseDoubleClickEventArgs(layerId,
                featureId, location, position));
        }

        /// <summary>
        /// Updates the rectangle's bounds and then raises dragMoved, so handlers always see the
        /// bounds from this move; for other layers the four bound values are ignored.
        /// </summary>
        internal void RaiseDragMoved(string layerId, int featureId, double x, double y,
            double lat, double lng, double swLat, double swLng, double neLat, double neLng)
        {
            Point location = new Point((int)x, (int)y);
            LatLng position = new LatLng(lat, lng);
            // A null lookup result, whether the id names some other kind of layer or no layer at
            // all, skips the bounds update but not the event.
            RectangleLayer layer = GetRectangleLayer(layerId);
            bool isRectangleLayer = layer != null;
            if (isRectangleLayer)
                layer.Collection.SetBounds(featureId, new LatLngBounds(swLat,
                    swLng, neLat, neLng));
            // The null-conditional call raises the event only when subscribers exist; the bounds
            // update above happens either way.
            dragMoved?.Invoke(this, new FeatureDragEventArgs(layerId, featureId,
                location, position));
        }

        /// <summary>
        /// Same sequence as RaiseDragMoved; here the stored bounds end up holding the corners
        /// reported when the drag finished.
        /// </summary>
        internal void RaiseDragEnded(string layerId, int featureId, double x, double y,
            double lat, double lng, double swLat, double swLng, double neLat, double neLng)
        {
            Point location = new Point((int)x, (int)y);
            LatLng position = new LatLng(lat, lng);
            RectangleLayer layer = GetRectangleLayer(layerId);
            bool isRectangleLayer = layer != null;
            if (isRectangleLayer)
                layer.Collection.SetBounds(featureId, new LatLngBounds(swLat,
                    swLng, neLat, neLng));
            // Handlers of dragEnded can read the final rectangle bounds from the layer, because
            // SetBounds ran first.
            dragEnded?.Invoke(this, new FeatureDragEventArgs(layerId, featureId,
                location, position));
        }

        /// <summary>
        /// Same sequence for the start of a drag, so the stored bounds match the rectangle's
        /// position before it moves.
        /// </summary>
        internal void RaiseDragStarted(string layerId, int featureId,
            double x, double y, double lat, double lng, double swLat, double swLng,
            double neLat, double neLng)
        {
            Point location = new Point((int)x, (int)y);
            LatLng position = new LatLng(lat, lng);
            RectangleLayer layer = GetRectangleLayer(layerId);
            bool isRectangleLayer = layer != null;
            if (isRectangleLayer)
                layer.Collection.SetBounds(featureId, new LatLngBounds(swLat,
                    swLng, neLat, neLng));
            dragStarted?.Invoke(this, new FeatureDragEventArgs(layerId, featureId,
                location, position));
        }

        /// <summary>
        /// Updates only the stored bounds of a rectangle feature and raises no event; ids that do
        /// not resolve to a rectangle layer are ignored.
        /// </summary>
        internal void SetRectangleBounds(string layerId, int featureId, bool isDragging,
            double swLat, double swLng, double neLat, double neLng)
        {
            RectangleLayer layer = GetRectangleLayer(layerId);
            bool isRectangleLayer = layer != null;
            if (isRectangleLayer)
                layer.Collection.SetBounds(featureId, new LatLngBounds(swLat,
                    swLng, neLat, neLng));
        }

        /// <summary>
        /// Casting the int to the enum does not check it, so each known layer-type value picks one
        /// cluster event and any other value does nothing; for example, a code equal to
        /// IconPinLayer raises clusterCleared.
        /// </summary>
        internal void RaiseClusteringEvent(int evtType, string layerId)
        {
            // Every case raises its event with arguments carrying only the layer id.
            switch ((FeatureLayerTypeOption)evtType)
            {
                case FeatureLayerTypeOption.CharPinLayer:
                    clusterAdded?.Invoke(this, new FeatureClusteringEventArgs(layerId));
                    break;
                case FeatureLayerTypeOption.DotPinLayer:
                    clusterRemoved?.Invoke(this, new FeatureClusteringEventArgs(layerId));
                    break;
                case FeatureLayerTypeOption.IconPinLayer:
                    clusterCleared?.Invoke(this, new FeatureClusteringEventArgs(layerId));
                    break;
                case FeatureLayerTypeOption.TextPinLayer:
                    clusterRefreshed?.Invoke(this, new FeatureClusteringEventArgs(layerId));
                    break;
                case FeatureLayerTypeOption.IconLayer:
                    clusterSelected?.Invoke(this, new FeatureClusteringEventArgs(layerId));
                    break;
                case FeatureLayerTypeOption.BallPinLayer:
                    clusterHovered?.Invoke(this, new FeatureClusteringEventArgs(layerId));
                    break;
                case FeatureLayerTypeOption.BubblPinLayer:
                    clusterExpanded?.Invoke(this, new FeatureClusteringEventArgs(layerId));
                    break;
                case FeatureLayerTypeOption.FoamPinLayer:
                    clusterCollapsed?.Invoke(this, new FeatureClusteringEventArgs(layerId));
                    break;
                // Unmatched codes fall through silently with no event and no error.
                default:
                    break;
            }
        }

        /// <summary>
        /// For each clusterable layer type, looks up the layer, replaces its whole cluster list
        /// with the deserialized array, and then raises that type's clustering event.
        /// </summary>
        internal void SetLayerClusters(int evtType, string layerId, string clustersInfo)
        {
            switch ((FeatureLayerTypeOption)evtType)
            {
                case FeatureLayerTypeOption.CharPinLayer:
                    // The lookup uses the enum case chosen above, so a layer id paired with the
                    // wrong type code yields null and skips the update.
                    ClusterableCharPinLayer charPinLayer = GetClusterableCharPinLayer(layerId);
                    if (charPinLayer != null)
                    {
                        // Clear runs before the JSON is parsed, so if deserialization throws, the
                        // layer is left with an empty cluster list rather than its old clusters.
                        charPinLayer.Clusters.InternalClusters.Clear();
                        // AddRange after Clear replaces the list outright, so clusters are never
                        // merged with a previous result.
                        charPinLayer.Clusters.InternalClusters.AddRange(
                            JsonHelper.DeserializeJson<Cluster[]>(clustersInfo));
                    }
                    // Raised after the list is refreshed, and raised even when the layer was not
                    // found, so handlers may see an unchanged layer.
                    charPinClustering?.Invoke(this, new FeatureClusteringEventArgs(layerId));
                    break;
                case FeatureLayerTypeOption.DotPinLayer:
                    ClusterableDotPinLayer dotPinLayer = GetClusterableDotPinLayer(layerId);
                    if (dotPinLayer != null)
                    {
                        dotPinLayer.Clusters.InternalClusters.Clear();
                        dotPinLayer.Clusters.InternalClusters.AddRange(
                            JsonHelper.DeserializeJson<Cluster[]>(clustersInfo));
                    }
                    // Same replace-then-notify order for dot pin layers, using their own end
                    // handler.
                    clusterableDotPinClusteringEndHandler?.Invoke(this, new FeatureClusteringEventArgs(layerId));
                    break;
                case FeatureLayerTypeOption.IconPinLayer:
                    ClusterableIconPinLayer iconPinLayer = GetClusterableIconPinLayer(layerId);
                    if (iconPinLayer != null)
                    {
                        iconPinLayer.Clusters.InternalClusters.Clear();
                        iconPinLayer.Clusters.InternalClusters.AddRange(
                            JsonHelper.DeserializeJson<Cluster[]>(clustersInfo));
                    }
                    // Same replace-then-notify order for icon pin layers.
                    clusterableIconPinClusteringEndHandler?.Invoke(this, new FeatureClusteringEventArgs(layerId));
                    break;
                case FeatureLayerTypeOption.TextPinLayer:
                    ClusterableTextPinLayer textPinLayer = GetClusterableTextPinLayer(layerId);
                    if (textPinLayer != null)
                    {
                        textPinLayer.Clusters.InternalClusters.Clear();
                        textPinLayer.Clusters.InternalClusters.AddRange(
                            JsonHelper.DeserializeJson<Cluster[]>(clustersInfo));
                    }
                    // Text pin layers report through clusteringEndHandler2.
                    clusteringEndHandler2?.Invoke(this, new FeatureClusteringEventArgs(layerId));
                    break;
                case FeatureLayerTypeOption.IconLayer:
                    ClusterableIconLayer iconLayer = GetClusterableIconLayer(layerId);
                    if (iconLayer != null)
                    {
                        iconLayer.Clusters.InternalClusters.Clear();
                        iconLayer.Clusters.InternalClusters.AddRange(
                            JsonHelper.DeserializeJson<Cluster[]>(clustersInfo));
                    }
                    // Icon layers report through clusteringEndHandler.
                    clusteringEndHandler?.Invoke(this, new FeatureClusteringEventArgs(layerId));
                    break;
                case FeatureLayerTypeOption.BallPinLayer:
                    ClusterableBallPinLayer ballPinLayer = GetClusterableBallPinLayer(layerId);
                    if (ballPinLayer != null)
                    {
                        ballPinLayer.Clusters.InternalClusters.Clear();
                        ballPinLayer.Clusters.InternalClusters.AddRange(
                            JsonHelper.DeserializeJson<Cluster[]>(clustersInfo));
                    }
                    // Same replace-then-notify order for ball pin layers.
                    ballPinClustering?.Invoke(this, new FeatureClusteringEventArgs(layerId));
                    break;
                case FeatureLayerTypeOption.BubblPinLayer:
                    ClusterableBubblePinLayer bubblePinLayer = GetClusterableBubblePinLayer(layerId);
                    if (bubblePinLayer != null)
                    {
                        bubblePinLayer.Clusters.InternalClusters.Clear();
                        bubblePinLayer.Clusters.InternalClusters.AddRange(
                            JsonHelper.DeserializeJson<Cluster[]>(clustersInfo));
                    }
                    // Same replace-then-notify order for bubble pin layers.
                    bubblePinClustering?.Invoke(this, new FeatureClusteringEventArgs(layerId));
                    break;
                case FeatureLayerTypeOption.FoamPinLayer:
                    ClusterableFoamPinLayer foamPinLayer = GetClusterableFoamPinLayer(layerId);
                    if (foamPinLayer != null)
                    {
                        foamPinLayer.Clusters.InternalClusters.Clear();
                        foamPinLayer.Clusters.InternalClusters.AddRange(
                            JsonHelper.DeserializeJson<Cluster[]>(clustersInfo));
                    }
                    // Same replace-then-notify order for foam pin layers.
                    clusterableFoamPinClusteringEndHandler?.Invoke(this, new FeatureClusteringEventArgs(layerId));
                    break;
                // Unknown type codes leave every layer untouched, ignore the JSON and raise
                // nothing.
                default:
                    break;
            }
        }
    }
}
