/*
 * Applies a marker drag, reported with both screen and map coordinates, to the matching feature
 * layer and passes it on to listeners. Both methods have the same shape. Each builds a
 * System.Drawing.Point from the device position and a LatLng from the map position, then picks one
 * of sixteen layer kinds from the type option. It writes the new latitude and longitude onto the
 * marker at the given index of the layer found by id, and then raises an event field specific to
 * that layer kind and to the method. Because the marker is updated before the event fires,
 * handlers that read the layer back see the dragged position. The Icon alias keeps the marker type
 * apart from System.Drawing.Icon, which the Drawing import would otherwise bring in.
 */
using Calvobex.GoogleMap.FeatureLayers.Events;
using Calvobex.GoogleMap.FeatureLayers.MarkerLayers;
using Calvobex.GoogleMap.Features.Markers;
using Calvobex.GoogleMap.GeoData;
using System.Collections.Concurrent;
using System.Drawing;
using Icon = Calvobex.GoogleMap.Features.Markers.Icon;

namespace Calvobex.GoogleMap.FeatureLayers.Collections
{
    public sealed partial class FeatureLayerCollection
    {
        /// <summary>
        /// Handles one drag report for a single marker, identified by layer kind, layer id and
        /// index within that layer's collection. The event is raised even when no layer with that
        /// id exists; nothing is changed then, but listeners still get the id, index and both
        /// positions. A type value with no matching case falls out of the switch with no update and
        /// no event. The index is passed straight to the collection indexer with no range check in
        /// this method.
        /// </summary>
        internal void DragFeatureMarker(FeatureLayerTypeOption type, string id, int index, double deviceX, double deviceY, double lat, double lng)
        {
            // The cast truncates toward zero, so a device position of (120.7, -4.2) becomes the
            // point (120, -4): fractional pixels are dropped, not rounded. In an unchecked
            // context, doubles outside the int range give an unspecified value.
            var point = new Point((int)deviceX, (int)deviceY);
            // Built once and shared by whichever case runs. The marker itself receives the raw lat
            // and lng separately, so the event and the stored marker carry the same coordinates.
            var latlng = new LatLng(lat, lng);

            // Each case pairs one layer lookup with one event field. A plain kind and its
            // clusterable kind share a marker class, such as CharPin in both CharPinLayer and
            // ClusterableCharPinLayer. They still differ in lookup and in event.
            switch (type)
            {
                case FeatureLayerTypeOption.IconLayer:
                    {
                        // A null result means no icon layer is registered under this id. The
                        // position update is skipped, but the event below still fires.
                        var layer = GetIconLayer(id);
                        if (layer != null)
                        {
                            // Both coordinates are set on the element read from the layer's
                            // collection at index. A bad index is not caught here, so it goes
                            // straight to the indexer.
                            Icon icon = layer.Collection[index];
                            icon.Lng = lng;
                            icon.Lat = lat;
                        }

                        // The null-conditional call skips the whole invocation, including building
                        // the FeatureDragEventArgs, when no handler is attached. The field is read
                        // once for the null test and the call.
                        featureDragEvent37?.Invoke(this, new FeatureDragEventArgs(id, index, point, latlng));
                        break;
                    }

                case FeatureLayerTypeOption.CharPinLayer:
                    {
                        var layer = GetCharPinLayer(id);
                        if (layer != null)
                        {
                            CharPin pin = layer.Collection[index];
                            pin.Lng = lng;
                            pin.Lat = lat;
                        }

                        // Same pattern as the icon case. Each layer kind has its own event field,
                        // so a handler attached for char pins hears nothing from dot pins or from
                        // clusterable char pins.
                        charPinDragStartHandler?.Invoke(this, new FeatureDragEventArgs(id, index, point, latlng));
                        break;
                    }

                case FeatureLayerTypeOption.DotPinLayer:
                    {
                        var layer = GetDotPinLayer(id);
                        if (layer != null)
                        {
                            DotPin pin = layer.Collection[index];
                            pin.Lat = lat;
                            pin.Lng = lng;
                        }

                        dotPinDragStartHandler?.Invoke(this, new FeatureDragEventArgs(id, index, point, latlng));
                        break;
                    }

                case FeatureLayerTypeOption.IconPinLayer:
                    {
                        var layer = GetIconPinLayer(id);
                        if (layer != null)
                        {
                            IconPin pin = layer.Collection[index];
                            pin.Lat = lat;
                            pin.Lng = lng;
                        }

                        featureDragEvent94?.Invoke(this, new FeatureDragEventArgs(id, index, point, latlng));
                        break;
                    }

                case FeatureLayerTypeOption.TextPinLayer:
                    {
                        var layer = GetTextPinLayer(id);
                        if (layer != null)
                        {
                            TextPin pin = layer.Collection[index];
                            pin.Lat = lat;
                            pin.Lng = lng;
                        }

                        featureDragEvent113?.Invoke(this, new FeatureDragEventArgs(id, index, point, latlng));
                        break;
                    }

                // Clusterable layers are looked up separately. An id registered only as a plain
                // CharPinLayer yields null here, so the drag reaches listeners but no marker
                // moves.
                case FeatureLayerTypeOption.ClusterableCharPinLayer:
                    {
                        var layer = GetClusterableCharPinLayer(id);
                        if (layer != null)
                        {
                            CharPin pin = layer.Collection[index];
                            pin.Lat = lat;
                            pin.Lng = lng;
                        }

                        // The clusterable char pin event is distinct from the plain char pin event
                        // raised in the CharPinLayer case above.
                        dragStartHandler?.Invoke(this, new FeatureDragEventArgs(id, index, point, latlng));
                        break;
                    }

                case FeatureLayerTypeOption.ClusterableDotPinLayer:
                    {
                        var layer = GetClusterableDotPinLayer(id);
                        if (layer != null)
                        {
                            DotPin pin = layer.Collection[index];
                            pin.Lat = lat;
                            pin.Lng = lng;
                        }

                        dragStartHandler2?.Invoke(this, new FeatureDragEventArgs(id, index, point, latlng));
                        break;
                    }

                case FeatureLayerTypeOption.ClusterableIconPinLayer:
                    {
                        var layer = GetClusterableIconPinLayer(id);
                        if (layer != null)
                        {
                            IconPin pin = layer.Collection[index];
                            pin.Lat = lat;
                            pin.Lng = lng;
                        }

                        clusterableIconPinDragStartHandler?.Invoke(this, new FeatureDragEventArgs(id, index, point, latlng));
                        break;
                    }

                case FeatureLayerTypeOption.ClusterableTextPinLayer:
                    {
                        var layer = GetClusterableTextPinLayer(id);
                        if (layer != null)
                        {
                            TextPin pin = layer.Collection[index];
                            pin.Lat = lat;
                            pin.Lng = lng;
                        }

                        clusterableTextPinDragStartHandler?.Invoke(this, new FeatureDragEventArgs(id, index, point, latlng));
                        break;
                    }

                // Clusterable icon layers hold the same Icon marker type as plain icon layers,
                // reached through their own lookup.
                case FeatureLayerTypeOption.ClusterableIconLayer:
                    {
                        var layer = GetClusterableIconLayer(id);
                        if (layer != null)
                        {
                            Icon icon = layer.Collection[index];
                            icon.Lat = lat;
                            icon.Lng = lng;
                        }

                        clusterableIconDragStartHandler?.Invoke(this, new FeatureDragEventArgs(id, index, point, latlng));
                        break;
                    }

                // Ball, bubble and foam pins each come in plain and clusterable kinds, and each of
                // the six gets its own case and event.
                case FeatureLayerTypeOption.BallPinLayer:
                    {
                        var layer = GetBallPinLayer(id);
                        if (layer != null)
                        {
                            BallPin pin = layer.Collection[index];
                            pin.Lat = lat;
                            pin.Lng = lng;
                        }

                        dragStartHandler5?.Invoke(this, new FeatureDragEventArgs(id, index, point, latlng));
                        break;
                    }

                case FeatureLayerTypeOption.ClusterableBallPinLayer:
                    {
                        var layer = GetClusterableBallPinLayer(id);
                        if (layer != null)
                        {
                            BallPin pin = layer.Collection[index];
                            pin.Lat = lat;
                            pin.Lng = lng;
                        }

                        clusterableBallPinDragStartHandler?.Invoke(this, new FeatureDragEventArgs(id, index, point, latlng));
                        break;
                    }

                case FeatureLayerTypeOption.BubblePinLayer:
                    {
                        var layer = GetBubblePinLayer(id);
                        if (layer != null)
                        {
                            BubblePin pin = layer.Collection[index];
                            pin.Lat = lat;
                            pin.Lng = lng;
                        }

                        bubblePinDragStartHandler?.Invoke(this, new FeatureDragEventArgs(id, index, point, latlng));
                        break;
                    }

                case FeatureLayerTypeOption.ClusterableBubblePinLayer:
                    {
                        var layer = GetClusterableBubblePinLayer(id);
                        if (layer != null)
                        {
                            BubblePin pin = layer.Collection[index];
                            pin.Lat = lat;
                            pin.Lng = lng;
                        }

                        dragStartHandler3?.Invoke(this, new FeatureDragEventArgs(id, index, point, latlng));
                        break;
                    }

                case FeatureLayerTypeOption.FoamPinLayer:
                    {
                        var layer = GetFoamPinLayer(id);
                        if (layer != null)
                        {
                            FoamPin pin = layer.Collection[index];
                            pin.Lat = lat;
                            pin.Lng = lng;
                        }

                        featureDragEvent151?.Invoke(this, new FeatureDragEventArgs(id, index, point, latlng));
                        break;
                    }

                case FeatureLayerTypeOption.ClusterableFoamPinLayer:
                    {
                        var layer = GetClusterableFoamPinLayer(id);
                        if (layer != null)
                        {
                            FoamPin pin = layer.Collection[index];
                            pin.Lat = lat;
                            pin.Lng = lng;
                        }

                        // Last case: anything not matched by the sixteen cases leaves the marker
                        // untouched and raises nothing.
                        dragStartHandler4?.Invoke(this, new FeatureDragEventArgs(id, index, point, latlng));
                        break;
                    }
            }
        }

        /// <summary>
        /// Performs the same position update as DragFeatureMarker for the same sixteen layer kinds,
        /// but every case raises a different event field from that method's. Listeners can
        /// therefore tell which entry point reported the drag. As there, the marker changes before
        /// the event, and the event fires even when the id lookup returns null. The two methods
        /// share no state beyond the layers they both write to, and neither calls the other.
        /// </summary>
        internal void DragFeatureMarkerFromOrigin(FeatureLayerTypeOption type, string id, int index, double deviceX, double deviceY, double lat, double lng)
        {
            // Same truncating conversion as in DragFeatureMarker, so (120.7, -4.2) becomes the
            // point (120, -4).
            var point = new Point((int)deviceX, (int)deviceY);
            // Passed unchanged into the event arguments of whichever case matches.
            var latlng = new LatLng(lat, lng);

            // Cases and lookups mirror DragFeatureMarker one for one; only the raised field
            // differs. A type value outside the sixteen cases leaves everything unchanged.
            switch (type)
            {
                case FeatureLayerTypeOption.IconLayer:
                    {
                        // Null when no icon layer has this id; the event still fires with the
                        // reported coordinates.
                        var layer = GetIconLayer(id);
                        if (layer != null)
                        {
                            Icon icon = layer.Collection[index];
                            icon.Lng = lng;
                            icon.Lat = lat;
                        }

                        // This icon layer event is separate from the one DragFeatureMarker raises
                        // for the same layer kind.
                        featureDragEvent38?.Invoke(this, new FeatureDragEventArgs(id, index, point, latlng));
                        break;
                    }

                case FeatureLayerTypeOption.CharPinLayer:
                    {
                        var layer = GetCharPinLayer(id);
                        if (layer != null)
                        {
                            CharPin pin = layer.Collection[index];
                            pin.Lng = lng;
                            pin.Lat = lat;
                        }

                        // Handlers attached here receive only char pin drags reported through this
                        // method.
                        charPinDragHandler?.Invoke(this, new FeatureDragEventArgs(id, index, point, latlng));
                        break;
                    }

                case FeatureLayerTypeOption.DotPinLayer:
                    {
                        var layer = GetDotPinLayer(id);
                        if (layer != null)
                        {
                            DotPin pin = layer.Collection[index];
                            pin.Lat = lat;
                            pin.Lng = lng;
                        }

                        dotPinDragHandler?.Invoke(this, new FeatureDragEventArgs(id, index, point, latlng));
                        break;
                    }

                case FeatureLayerTypeOption.IconPinLayer:
                    {
                        var layer = GetIconPinLayer(id);
                        if (layer != null)
                        {
                            IconPin pin = layer.Collection[index];
                            pin.Lat = lat;
                            pin.Lng = lng;
                        }

                        featureDragEvent95?.Invoke(this, new FeatureDragEventArgs(id, index, point, latlng));
                        break;
                    }

                case FeatureLayerTypeOption.TextPinLayer:
                    {
                        var layer = GetTextPinLayer(id);
                        if (layer != null)
                        {
                            TextPin pin = layer.Collection[index];
                            pin.Lat = lat;
                            pin.Lng = lng;
                        }

                        featureDragEvent114?.Invoke(this, new FeatureDragEventArgs(id, index, point, latlng));
                        break;
                    }

                case FeatureLayerTypeOption.ClusterableCharPinLayer:
                    {
                        // The clusterable lookup is independent of GetCharPinLayer, so the same id
                        // can resolve in one and not the other.
                        var layer = GetClusterableCharPinLayer(id);
                        if (layer != null)
                        {
                            CharPin pin = layer.Collection[index];
                            pin.Lat = lat;
                            pin.Lng = lng;
                        }

                        // Distinct from the field raised by DragFeatureMarker for clusterable char
                        // pins.
                        dragHandler2?.Invoke(this, new FeatureDragEventArgs(id, index, point, latlng));
                        break;
                    }

                case FeatureLayerTypeOption.ClusterableDotPinLayer:
                    {
                        var layer = GetClusterableDotPinLayer(id);
                        if (layer != null)
                        {
                            DotPin pin = layer.Collection[index];
                            pin.Lat = lat;
                            pin.Lng = lng;
                        }

                        dragHandler3?.Invoke(this, new FeatureDragEventArgs(id, index, point, latlng));
                        break;
                    }

                case FeatureLayerTypeOption.ClusterableIconPinLayer:
                    {
                        var layer = GetClusterableIconPinLayer(id);
                        if (layer != null)
                        {
                            IconPin pin = layer.Collection[index];
                            pin.Lat = lat;
                            pin.Lng = lng;
                        }

                        clusterableIconPinDragHandler?.Invoke(this, new FeatureDragEventArgs(id, index, point, latlng));
                        break;
                    }

                case FeatureLayerTypeOption.ClusterableTextPinLayer:
                    {
                        var layer = GetClusterableTextPinLayer(id);
                        if (layer != null)
                        {
                            TextPin pin = layer.Collection[index];
                            pin.Lat = lat;
                            pin.Lng = lng;
                        }

                        clusterableTextPinDragHandlers?.Invoke(this, new FeatureDragEventArgs(id, index, point, latlng));
                        break;
                    }

                case FeatureLayerTypeOption.ClusterableIconLayer:
                    {
                        // Clusterable icon layers use the same Icon marker type as plain icon
                        // layers.
                        var layer = GetClusterableIconLayer(id);
                        if (layer != null)
                        {
                            Icon icon = layer.Collection[index];
                            icon.Lat = lat;
                            icon.Lng = lng;
                        }

                        clusterableIconDragHandler?.Invoke(this, new FeatureDragEventArgs(id, index, point, latlng));
                        break;
                    }

                case FeatureLayerTypeOption.BallPinLayer:
                    {
                        var layer = GetBallPinLayer(id);
                        if (layer != null)
                        {
                            BallPin pin = layer.Collection[index];
                            pin.Lat = lat;
                            pin.Lng = lng;
                        }

                        // Ball pin drags from this method go to this field only.
                        ballPinDragHandler?.Invoke(this, new FeatureDragEventArgs(id, index, point, latlng));
                        break;
                    }

                case FeatureLayerTypeOption.ClusterableBallPinLayer:
                    {
                        var layer = GetClusterableBallPinLayer(id);
                        if (layer != null)
                        {
                            BallPin pin = layer.Collection[index];
                            pin.Lat = lat;
                            pin.Lng = lng;
                        }

                        clusterableBallPinDragHandler?.Invoke(this, new FeatureDragEventArgs(id, index, point, latlng));
                        break;
                    }

                case FeatureLayerTypeOption.BubblePinLayer:
                    {
                        var layer = GetBubblePinLayer(id);
                        if (layer != null)
                        {
                            BubblePin pin = layer.Collection[index];
                            pin.Lat = lat;
                            pin.Lng = lng;
                        }

                        bubblePinDragHandler?.Invoke(this, new FeatureDragEventArgs(id, index, point, latlng));
                        break;
                    }

                case FeatureLayerTypeOption.ClusterableBubblePinLayer:
                    {
                        var layer = GetClusterableBubblePinLayer(id);
                        if (layer != null)
                        {
                            BubblePin pin = layer.Collection[index];
                            pin.Lat = lat;
                            pin.Lng = lng;
                        }

                        // Event for clusterable bubble pins from this method.
                        dragHandler4?.Invoke(this, new FeatureDragEventArgs(id, index, point, latlng));
                        break;
                    }

                case FeatureLayerTypeOption.FoamPinLayer:
                    {
                        var layer = GetFoamPinLayer(id);
                        if (layer != null)
                        {
                            FoamPin pin = layer.Collection[index];
                            pin.Lat = lat;
                            pin.Lng = lng;
                        }

                        featureDragEvent152?.Invoke(this, new FeatureDragEventArgs(id, index, point, latlng));
                        break;
                    }

                case FeatureLayerTypeOption.ClusterableFoamPinLayer:
                    {
                        var layer = GetClusterableFoamPinLayer(id);
                        if (layer != null)
                        {
                            FoamPin pin = layer.Collection[index];
                            pin.Lat = lat;
                            pin.Lng = lng;
                        }

                        // Last case: the clusterable foam pin event, raised whether or not the
                        // layer was found.
                        dragHandler5?.Invoke(this, new FeatureDragEventArgs(id, index, point, latlng));
                        break;
                    }
            }
        }
    }
}
