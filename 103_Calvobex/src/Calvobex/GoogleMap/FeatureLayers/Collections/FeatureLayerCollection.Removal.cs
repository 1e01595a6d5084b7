/*
 * Removes a feature layer from the collection by its id. The layer's features are emptied first,
 * through the collection of its concrete layer class, and then its entry is dropped from
 * featureLayers. Remove is the public entry point and goes through ClearLayer with removeAll set
 * to false.
 */
using Calvobex.GoogleMap.Exceptions;
using Calvobex.GoogleMap.FeatureLayers.MarkerLayers;
using System.Collections.Generic;
using System.Collections.ObjectModel;

namespace Calvobex.GoogleMap.FeatureLayers.Collections
{
    public sealed partial class FeatureLayerCollection
    {
        /// <summary>
        /// The removeAll flag only decides what happens when the id is missing. When it is true, a
        /// missing id returns quietly. When it is false, the id goes straight to the lookup with no
        /// existence check.
        /// </summary>
        private void ClearLayer(string layerId, bool removeAll)
        {
            // This check applies only when removeAll is true. Callers that pass false must already
            // know that the id is registered.
            if (removeAll && featureLayers.ContainsKey(layerId) == false)
            {
                return;
            }

            // The layer is looked up once here. Every case below reuses this instance instead of
            // reading the dictionary again.
            var layer = featureLayers[layerId];

            // Each case casts to the class named by the FeatureLayerType tag and then calls
            // RemoveAll on that class's Collection. The tag and the runtime class must agree: for
            // example, a layer tagged PolygonLayer that is not a PolygonLayer fails the cast with
            // InvalidCastException before anything is cleared.
            switch (layer.FeatureLayerType)
            {
                case FeatureLayerTypeOption.CharPinLayer:
                    ((CharPinLayer)layer).Collection.RemoveAll();
                    break;
                case FeatureLayerTypeOption.DotPinLayer:
                    ((DotPinLayer)layer).Collection.RemoveAll();
                    break;
                case FeatureLayerTypeOption.IconPinLayer:
                    ((IconPinLayer)layer).Collection.RemoveAll();
                    break;
                case FeatureLayerTypeOption.TextPinLayer:
                    ((TextPinLayer)layer).Collection.RemoveAll();
                    break;
                case FeatureLayerTypeOption.IconLayer:
                    ((IconLayer)layer).Collection.RemoveAll();
                    break;
                case FeatureLayerTypeOption.PolylineLayer:
                    ((PolylineLayer)layer).Collection.RemoveAll();
                    break;
                case FeatureLayerTypeOption.PolygonLayer:
                    ((PolygonLayer)layer).Collection.RemoveAll();
                    break;
                case FeatureLayerTypeOption.HeatmapLayer:
                    ((HeatmapLayer)layer).Collection.RemoveAll();
                    break;
                case FeatureLayerTypeOption.CircleLayer:
                    ((CircleLayer)layer).Collection.RemoveAll();
                    break;
                case FeatureLayerTypeOption.RectangleLayer:
                    ((RectangleLayer)layer).Collection.RemoveAll();
                    break;
                case FeatureLayerTypeOption.ClusterableCharPinLayer:
                    ((ClusterableCharPinLayer)layer).Collection.RemoveAll();
                    break;
                case FeatureLayerTypeOption.ClusterableDotPinLayer:
                    ((ClusterableDotPinLayer)layer).Collection.RemoveAll();
                    break;
                case FeatureLayerTypeOption.ClusterableIconPinLayer:
                    ((ClusterableIconPinLayer)layer).Collection.RemoveAll();
                    break;
                case FeatureLayerTypeOption.ClusterableTextPinLayer:
                    ((ClusterableTextPinLayer)layer).Collection.RemoveAll();
                    break;
                case FeatureLayerTypeOption.ClusterableIconLayer:
                    ((ClusterableIconLayer)layer).Collection.RemoveAll();
                    break;
                case FeatureLayerTypeOption.BallPinLayer:
                    ((BallPinLayer)layer).Collection.RemoveAll();
                    break;
                case FeatureLayerTypeOption.ClusterableBallPinLayer:
                    ((ClusterableBallPinLayer)layer).Collection.RemoveAll();
                    break;
                case FeatureLayerTypeOption.BubblePinLayer:
                    ((BubblePinLayer)layer).Collection.RemoveAll();
                    break;
                case FeatureLayerTypeOption.ClusterableBubblePinLayer:
                    ((ClusterableBubblePinLayer)layer).Collection.RemoveAll();
                    break;
                case FeatureLayerTypeOption.FoamPinLayer:
                    ((FoamPinLayer)layer).Collection.RemoveAll();
                    break;
                case FeatureLayerTypeOption.ClusterableFoamPinLayer:
                    ((ClusterableFoamPinLayer)layer).Collection.RemoveAll();
                    break;
                default:
                    // An unrecognised type throws before the Remove call further down. In that
                    // case the layer stays registered and keeps its features.
                    throw new FeatureLayerNotSupportedException();
            }

            // The entry is dropped only after its features were cleared without an exception.
            featureLayers.Remove(layerId);
        }

        public void Remove(string layerId)
        {
            // Passing false means an unknown id is not skipped by the early return in ClearLayer.
            ClearLayer(layerId, false);
        }
    }
}
