/*
 * Creates, registers and looks up the map's feature layers by id, and turns cluster mouse
 * notifications into events on the collection. Each Add method builds one concrete layer type
 * bound to Owner with a null third argument and hands it to TryRegisterLayer. TryRegisterLayer
 * first calls Owner.EnsureInitialized, then stores the layer in featureLayers under its Id only if
 * that id is free, and after that passes a string from StringProvider, the id and the numeric
 * layer type to Owner.ExecuteStringAsync. The indexer and the Get methods read the same
 * featureLayers store and return null for an unknown id. The two dispatch methods convert raw
 * coordinates into a PointF and a LatLng, then raise one event chosen from the layer type value.
 */
using System.Collections.Generic;
using System.Drawing;
using Calvobex.GoogleMap.FeatureLayers.Events;
using Calvobex.GoogleMap.FeatureLayers.MarkerLayers;
using Calvobex.GoogleMap.GeoData;

namespace Calvobex.GoogleMap.FeatureLayers.Collections
{
    public sealed partial class FeatureLayerCollection
    {
        #region Events 

        /// <summary>
        /// Raises at most one of eight cluster events for a single notification. Only
        /// featureLayerType picks the event; mouseEventType, layerId and featureIds go into the
        /// event args unchanged, and featureIds is passed as the same list reference.
        /// </summary>
        internal void DispatchClusterMouseEvent(
            int featureLayerType,
            string layerId,
            int mouseEventType,
            List<int> featureIds,
            double screenCoordinateX,
            double screenCoordinateY,
            double latitude,
            double longitude)
        {
            // PointF holds single-precision values, so the doubles are cast to float and keep
            // roughly seven significant digits.
            var point = new PointF(
                        (float)screenCoordinateX,
                        (float)screenCoordinateY);

            // Latitude and longitude stay as doubles; only the screen point loses precision.
            var latLng = new LatLng(latitude, longitude);

            // Subtracting 12 maps the even types 12 through 26 onto the cases 0 through 14. For
            // example, a type of 20 gives 8 and raises clusterMouseOverHandler. Odd values, and
            // values below 12 or above 26, match no case and raise nothing.
            switch (featureLayerType - 12)
            {
                // The ?. operator skips both the call and the building of the args when no handler
                // is attached, so each case allocates its FeatureClusterMouseEventArgs only when
                // the event has subscribers.
                case 0: clusterClick?.Invoke(this, new FeatureClusterMouseEventArgs(layerId, mouseEventType, featureIds, point, latLng)); break;
                case 2: clusterDoubleClick?.Invoke(this, new FeatureClusterMouseEventArgs(layerId, mouseEventType, featureIds, point, latLng)); break;
                case 4: clusterMouseDown?.Invoke(this, new FeatureClusterMouseEventArgs(layerId, mouseEventType, featureIds, point, latLng)); break;
                case 6: clusterMouseUp?.Invoke(this, new FeatureClusterMouseEventArgs(layerId, mouseEventType, featureIds, point, latLng)); break;
                case 8: clusterMouseOverHandler?.Invoke(this, new FeatureClusterMouseEventArgs(layerId, mouseEventType, featureIds, point, latLng)); break;
                case 10: clusterMouseEnter?.Invoke(this, new FeatureClusterMouseEventArgs(layerId, mouseEventType, featureIds, point, latLng)); break;
                case 12: clusterMouseLeave?.Invoke(this, new FeatureClusterMouseEventArgs(layerId, mouseEventType, featureIds, point, latLng)); break;
                // Type 26 is the highest value that is handled.
                case 14: clusterMouseMove?.Invoke(this, new FeatureClusterMouseEventArgs(layerId, mouseEventType, featureIds, point, latLng)); break;
            }
        }

        /// <summary>
        /// Uses the same type offset and argument construction as DispatchClusterMouseEvent but
        /// raises a separate set of events. Handlers attached to that set are not called from this
        /// method, and the reverse is also true.
        /// </summary>
        internal void DispatchClusterMouseEventAlt(
            int featureLayerType,
            string layerId,
            int mouseEventType,
            List<int> featureIds,
            double screenCoordinateX,
            double screenCoordinateY,
            double latitude,
            double longitude)
        {
            var point = new PointF(
                        (float)screenCoordinateX,
                        (float)screenCoordinateY);

            var latLng = new LatLng(latitude, longitude);

            // As in the other dispatcher, types 12 through 26 in steps of 2 are handled, and any
            // other value is ignored without error.
            switch (featureLayerType - 12)
            {
                case 0: clusterClickAlt?.Invoke(this, new FeatureClusterMouseEventArgs(layerId, mouseEventType, featureIds, point, latLng)); break;
                case 2: clusterDoubleClickAlt?.Invoke(this, new FeatureClusterMouseEventArgs(layerId, mouseEventType, featureIds, point, latLng)); break;
                case 4: clusterMouseDownAlt?.Invoke(this, new FeatureClusterMouseEventArgs(layerId, mouseEventType, featureIds, point, latLng)); break;
                // In this set, offset 6 (type 18) raises clusterMouseOutHandlers and offset 8
                // (type 20) raises clusterMouseOutHandler. At the same offsets,
                // DispatchClusterMouseEvent raises clusterMouseUp and clusterMouseOverHandler.
                case 6: clusterMouseOutHandlers?.Invoke(this, new FeatureClusterMouseEventArgs(layerId, mouseEventType, featureIds, point, latLng)); break;
                case 8: clusterMouseOutHandler?.Invoke(this, new FeatureClusterMouseEventArgs(layerId, mouseEventType, featureIds, point, latLng)); break;
                case 10: clusterMouseEnterAlt?.Invoke(this, new FeatureClusterMouseEventArgs(layerId, mouseEventType, featureIds, point, latLng)); break;
                case 12: clusterMouseLeaveAlt?.Invoke(this, new FeatureClusterMouseEventArgs(layerId, mouseEventType, featureIds, point, latLng)); break;
                case 14: clusterMouseMoveAlt?.Invoke(this, new FeatureClusterMouseEventArgs(layerId, mouseEventType, featureIds, point, latLng)); break;
            }
        }
        #endregion

        /// <summary>
        /// Returns the layer as the base FeatureLayer type. An unknown id gives null and does not
        /// throw. Callers who need the concrete type use a Get method or cast the result
        /// themselves.
        /// </summary>
        public FeatureLayer this[string layerId]
            => featureLayers.ContainsKey(layerId) ? featureLayers[layerId] : null;

        /// <summary>
        /// Returns true only when the layer was newly stored and the Owner call did not throw.
        /// Callers rely on a false result to discard the layer they just built.
        /// </summary>
        private bool TryRegisterLayer(FeatureLayer facadeLayer)
        {
            // This call sits outside the try, so an exception from it reaches the caller instead
            // of turning into a false result.
            Owner.EnsureInitialized();

            // Starts as false so that the duplicate-id path returns false without further
            // assignment.
            var result = false;

            try
            {
                // A duplicate id keeps the layer that is already registered, sends nothing to
                // Owner and leaves result false.
                if (!featureLayers.ContainsKey(facadeLayer.Id))
                {
                    featureLayers.Add(
                            facadeLayer.Id,
                            facadeLayer);

                    // result is set to true before the Owner call. If that call throws, the catch
                    // block sets it back to false.
                    result = true;

                    // Runs only for a newly stored id, after the layer is already in
                    // featureLayers. FeatureLayerType is cast to int for the argument array, and
                    // the value returned by ExecuteStringAsync is not used here.
                    Owner.ExecuteStringAsync(
                            StringProvider.hyy("", 63137),
                            new object[] { facadeLayer.Id, (int)facadeLayer.FeatureLayerType });
                }
            }
            catch
            {
                // Any exception from storing the layer or from the Owner call is swallowed and
                // reported only as false.
                result = false;
            }

            return result;
        }

        /// <summary>
        /// Each Add method follows the same pattern. It builds the layer, registers it, and returns
        /// it, or returns null when the id is already taken or registration failed. After a null
        /// result, the new layer object is unreachable from the collection.
        /// </summary>
        public CharPinLayer AddCharPinLayer(string layerId)
        {
            CharPinLayer layer = new CharPinLayer(
                    Owner,
                    layerId,
                    null);

            // The cast on null only gives the conditional expression a single type; the same
            // pattern repeats in every Add method below.
            return TryRegisterLayer(layer)
                    ? layer
                    : (CharPinLayer)null;
        }
        /// <summary>
        /// Returns null for a duplicate id, like AddCharPinLayer.
        /// </summary>
        public DotPinLayer AddDotPinLayer(string layerId)
        {
            DotPinLayer layer = new DotPinLayer(
                    Owner,
                    layerId,
                    null);

            return TryRegisterLayer(layer)
                    ? layer
                    : (DotPinLayer)null;
        }
        /// <summary>
        /// Follows the same build, register and return-or-null steps.
        /// </summary>
        public IconPinLayer AddIconPinLayer(string layerId)
        {
            IconPinLayer layer = new IconPinLayer(
                    Owner,
                    layerId,
                    null);

            return TryRegisterLayer(layer)
                    ? layer
                    : (IconPinLayer)null;
        }
        /// <summary>
        /// Returns null when TryRegisterLayer reports false.
        /// </summary>
        public TextPinLayer AddTextPinLayer(string layerId)
        {
            TextPinLayer layer = new TextPinLayer(
                    Owner,
                    layerId,
                    null);

            return TryRegisterLayer(layer)
                    ? layer
                    : (TextPinLayer)null;
        }

        /// <summary>
        /// Follows the same pattern; the id space is shared with every other layer type.
        /// </summary>
        public IconLayer AddIconLayer(string layerId)
        {
            IconLayer layer = new IconLayer(
                    Owner,
                    layerId,
                    null);

            return TryRegisterLayer(layer)
                    ? layer
                    : (IconLayer)null;
        }

        /// <summary>
        /// An id already used by a layer of any type makes this return null.
        /// </summary>
        public PolylineLayer AddPolylineLayer(string layerId)
        {
            PolylineLayer layer = new PolylineLayer(
                    Owner,
                    layerId,
                    null);

            return TryRegisterLayer(layer)
                    ? layer
                    : (PolylineLayer)null;
        }

        /// <summary>
        /// Returns the new polygon layer, or null for a taken id.
        /// </summary>
        public PolygonLayer AddPolygonLayer(string layerId)
        {
            PolygonLayer layer = new PolygonLayer(
                    Owner,
                    layerId,
                    null);

            return TryRegisterLayer(layer)
                    ? layer
                    : (PolygonLayer)null;
        }

        /// <summary>
        /// Follows the same register-or-null steps.
        /// </summary>
        public HeatmapLayer AddHeatmapLayer(string layerId)
        {
            HeatmapLayer layer = new HeatmapLayer(
                    Owner,
                    layerId,
                    null);

            return TryRegisterLayer(layer)
                    ? layer
                    : (HeatmapLayer)null;
        }

        /// <summary>
        /// Returns null when the id exists or registration throws.
        /// </summary>
        public CircleLayer AddCircleLayer(string layerId)
        {
            CircleLayer layer = new CircleLayer(
                    Owner,
                    layerId,
                    null);

            return TryRegisterLayer(layer)
                    ? layer
                    : (CircleLayer)null;
        }

        /// <summary>
        /// Follows the same pattern as the other Add methods.
        /// </summary>
        public RectangleLayer AddRectangleLayer(string layerId)
        {
            RectangleLayer layer = new RectangleLayer(
                    Owner,
                    layerId,
                    null);

            return TryRegisterLayer(layer)
                    ? layer
                    : (RectangleLayer)null;
        }

        /// <summary>
        /// Clusterable variants are registered through the same TryRegisterLayer and share the same
        /// id space.
        /// </summary>
        public ClusterableCharPinLayer AddClusterableCharPinLayer(string layerId)
        {
            ClusterableCharPinLayer layer = new ClusterableCharPinLayer(
                    Owner,
                    layerId,
                    null);

            return TryRegisterLayer(layer)
                    ? layer
                    : (ClusterableCharPinLayer)null;
        }
        /// <summary>
        /// Returns null for a taken id.
        /// </summary>
        public ClusterableDotPinLayer AddClusterableDotPinLayer(string layerId)
        {
            ClusterableDotPinLayer layer = new ClusterableDotPinLayer(
                    Owner,
                    layerId,
                    null);

            return TryRegisterLayer(layer)
                    ? layer
                    : (ClusterableDotPinLayer)null;
        }
        /// <summary>
        /// Follows the same build, register and return-or-null steps.
        /// </summary>
        public ClusterableIconPinLayer AddClusterableIconPinLayer(string layerId)
        {
            ClusterableIconPinLayer layer = new ClusterableIconPinLayer(
                    Owner,
                    layerId,
                    null);

            return TryRegisterLayer(layer)
                    ? layer
                    : (ClusterableIconPinLayer)null;
        }
        /// <summary>
        /// Returns null when registration reports false.
        /// </summary>
        public ClusterableTextPinLayer AddClusterableTextPinLayer(string layerId)
        {
            ClusterableTextPinLayer layer = new ClusterableTextPinLayer(
                    Owner,
                    layerId,
                    null);

            return TryRegisterLayer(layer)
                    ? layer
                    : (ClusterableTextPinLayer)null;
        }

        /// <summary>
        /// Follows the same pattern as the other Add methods.
        /// </summary>
        public ClusterableIconLayer AddClusterableIconLayer(string layerId)
        {
            ClusterableIconLayer layer = new ClusterableIconLayer(
                    Owner,
                    layerId,
                    null);

            return TryRegisterLayer(layer)
                    ? layer
                    : (ClusterableIconLayer)null;
        }

        /// <summary>
        /// Returns the new layer, or null for a taken id.
        /// </summary>
        public BallPinLayer AddBallPinLayer(string layerId)
        {
            BallPinLayer layer = new BallPinLayer(
                    Owner,
                    layerId,
                    null);

            return TryRegisterLayer(layer)
                    ? layer
                    : (BallPinLayer)null;
        }

        /// <summary>
        /// Follows the same register-or-null steps.
        /// </summary>
        public ClusterableBallPinLayer AddClusterableBallPinLayer(string layerId)
        {
            ClusterableBallPinLayer layer = new ClusterableBallPinLayer(
                    Owner,
                    layerId,
                    null);

            return TryRegisterLayer(layer)
                    ? layer
                    : (ClusterableBallPinLayer)null;
        }

        /// <summary>
        /// Returns null when TryRegisterLayer reports false.
        /// </summary>
        public BubblePinLayer AddBubblePinLayer(string layerId)
        {
            BubblePinLayer layer = new BubblePinLayer(
                    Owner,
                    layerId,
                    null);

            return TryRegisterLayer(layer)
                    ? layer
                    : (BubblePinLayer)null;
        }

        /// <summary>
        /// Follows the same pattern as the other Add methods.
        /// </summary>
        public ClusterableBubblePinLayer AddClusterableBubblePinLayer(string layerId)
        {
            ClusterableBubblePinLayer layer = new ClusterableBubblePinLayer(
                    Owner,
                    layerId,
                    null);

            return TryRegisterLayer(layer)
                    ? layer
                    : (ClusterableBubblePinLayer)null;
        }

        /// <summary>
        /// Returns null for an id already in use.
        /// </summary>
        public FoamPinLayer AddFoamPinLayer(string layerId)
        {
            FoamPinLayer layer = new FoamPinLayer(
                    Owner,
                    layerId,
                    null);

            return TryRegisterLayer(layer)
                    ? layer
                    : (FoamPinLayer)null;
        }

        /// <summary>
        /// This is the last Add method and follows the same pattern.
        /// </summary>
        public ClusterableFoamPinLayer AddClusterableFoamPinLayer(string layerId)
        {
            ClusterableFoamPinLayer layer = new ClusterableFoamPinLayer(
                    Owner,
                    layerId,
                    null);

            return TryRegisterLayer(layer)
                    ? layer
                    : (ClusterableFoamPinLayer)null;
        }

        /// <summary>
        /// Each Get method returns null only when the id is absent. If the id holds a layer that is
        /// not of the requested type or a type derived from it, the explicit cast throws
        /// InvalidCastException instead of returning null.
        /// </summary>
        public CharPinLayer GetCharPinLayer(string layerId)
                => featureLayers.ContainsKey(layerId)
                        ? (CharPinLayer)featureLayers[layerId]
                        : null;
        /// <summary>
        /// Throws InvalidCastException rather than returning null when the id belongs to a
        /// different kind of layer.
        /// </summary>
        public DotPinLayer GetDotPinLayer(string layerId)
                => featureLayers.ContainsKey(layerId)
                        ? (DotPinLayer)featureLayers[layerId]
                        : null;
        /// <summary>
        /// Uses the same lookup and cast as GetCharPinLayer.
        /// </summary>
        public IconPinLayer GetIconPinLayer(string layerId)
                => featureLayers.ContainsKey(layerId)
                        ? (IconPinLayer)featureLayers[layerId]
                        : null;
        /// <summary>
        /// Returns null only for an unknown id.
        /// </summary>
        public TextPinLayer GetTextPinLayer(string layerId)
                => featureLayers.ContainsKey(layerId)
                        ? (TextPinLayer)featureLayers[layerId]
                        : null;

        /// <summary>
        /// Uses the same two-step check-then-index lookup.
        /// </summary>
        public IconLayer GetIconLayer(string layerId)
                => featureLayers.ContainsKey(layerId)
                        ? (IconLayer)featureLayers[layerId]
                        : null;

        /// <summary>
        /// Throws on a type mismatch and returns null on a missing id.
        /// </summary>
        public PolylineLayer GetPolylineLayer(string layerId)
                => featureLayers.ContainsKey(layerId)
                        ? (PolylineLayer)featureLayers[layerId]
                        : null;

        /// <summary>
        /// Uses the same lookup and cast pattern.
        /// </summary>
        public PolygonLayer GetPolygonLayer(string layerId)
                => featureLayers.ContainsKey(layerId)
                        ? (PolygonLayer)featureLayers[layerId]
                        : null;

        /// <summary>
        /// Returns null only for an unknown id.
        /// </summary>
        public HeatmapLayer GetHeatmapLayer(string layerId)
                => featureLayers.ContainsKey(layerId)
                        ? (HeatmapLayer)featureLayers[layerId]
                        : null;

        /// <summary>
        /// Uses the same lookup and cast pattern.
        /// </summary>
        public CircleLayer GetCircleLayer(string layerId)
                => featureLayers.ContainsKey(layerId)
                        ? (CircleLayer)featureLayers[layerId]
                        : null;

        /// <summary>
        /// Throws on a type mismatch and returns null on a missing id.
        /// </summary>
        public RectangleLayer GetRectangleLayer(string layerId)
                => featureLayers.ContainsKey(layerId)
                        ? (RectangleLayer)featureLayers[layerId]
                        : null;

        /// <summary>
        /// Uses the same lookup and cast pattern.
        /// </summary>
        public ClusterableCharPinLayer GetClusterableCharPinLayer(string layerId)
                => featureLayers.ContainsKey(layerId)
                        ? (ClusterableCharPinLayer)featureLayers[layerId]
                        : null;
        /// <summary>
        /// Returns null only for an unknown id.
        /// </summary>
        public ClusterableDotPinLayer GetClusterableDotPinLayer(string layerId)
                => featureLayers.ContainsKey(layerId)
                        ? (ClusterableDotPinLayer)featureLayers[layerId]
                        : null;
        /// <summary>
        /// Uses the same lookup and cast pattern.
        /// </summary>
        public ClusterableIconPinLayer GetClusterableIconPinLayer(string layerId)
                => featureLayers.ContainsKey(layerId)
                        ? (ClusterableIconPinLayer)featureLayers[layerId]
                        : null;
        /// <summary>
        /// Throws on a type mismatch and returns null on a missing id.
        /// </summary>
        public ClusterableTextPinLayer GetClusterableTextPinLayer(string layerId)
                => featureLayers.ContainsKey(layerId)
                        ? (ClusterableTextPinLayer)featureLayers[layerId]
                        : null;

        /// <summary>
        /// Uses the same lookup and cast pattern.
        /// </summary>
        public ClusterableIconLayer GetClusterableIconLayer(string layerId)
                => featureLayers.ContainsKey(layerId)
                        ? (ClusterableIconLayer)featureLayers[layerId]
                        : null;

        /// <summary>
        /// Returns null only for an unknown id.
        /// </summary>
        public BallPinLayer GetBallPinLayer(string layerId)
                => featureLayers.ContainsKey(layerId)
                        ? (BallPinLayer)featureLayers[layerId]
                        : null;

        /// <summary>
        /// Uses the same lookup and cast pattern.
        /// </summary>
        public ClusterableBallPinLayer GetClusterableBallPinLayer(string layerId)
                => featureLayers.ContainsKey(layerId)
                        ? (ClusterableBallPinLayer)featureLayers[layerId]
                        : null;

        /// <summary>
        /// Throws on a type mismatch and returns null on a missing id.
        /// </summary>
        public BubblePinLayer GetBubblePinLayer(string layerId)
                => featureLayers.ContainsKey(layerId)
                        ? (BubblePinLayer)featureLayers[layerId]
                        : null;

        /// <summary>
        /// Uses the same lookup and cast pattern.
        /// </summary>
        public ClusterableBubblePinLayer GetClusterableBubblePinLayer(string layerId)
                => featureLayers.ContainsKey(layerId)
                        ? (ClusterableBubblePinLayer)featureLayers[layerId]
                        : null;

        /// <summary>
        /// Returns null only for an unknown id.
        /// </summary>
        public FoamPinLayer GetFoamPinLayer(string layerId)
                => featureLayers.ContainsKey(layerId)
                        ? (FoamPinLayer)featureLayers[layerId]
                        : null;

        /// <summary>
        /// This is the last Get method; it throws InvalidCastException on a mismatched stored type
        /// and returns null on a missing id.
        /// </summary>
        public ClusterableFoamPinLayer GetClusterableFoamPinLayer(string layerId)
                => featureLayers.ContainsKey(layerId)
                        ? (ClusterableFoamPinLayer)featureLayers[layerId]
                        : null;


    }
}
