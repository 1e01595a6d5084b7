/*
 * Holds the Heatmap objects of one HeatmapLayer and gives indexed read access plus three mutators.
 * Each mutator passes this collection and an index to a HeatmapCollectionExtensions helper, then
 * calls CapturedDataChanged on the layer's Source.
 */
using System.Collections.Generic;
using System.Diagnostics;
using Calvobex.GoogleMap.FeatureLayers;
using Calvobex.GoogleMap.GeoData;

namespace Calvobex.GoogleMap.Features.Collections
{
    public sealed class HeatmapCollection : FeatureCollectionBase
    {
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private HeatmapLayer _heatmapLayer;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private List<Heatmap> _heatmapList;

        internal HeatmapLayer Layer
        {
            get
            {
                return _heatmapLayer;
            }
            private set
            {
                _heatmapLayer = value;
            }
        }

        internal List<Heatmap> Heatmaps
        {
            get
            {
                return _heatmapList;
            }
            private set
            {
                _heatmapList = value;
            }
        }

        /// <summary>
        /// The list starts empty, and the layer is stored without a check; the mutators dereference
        /// it after their helper call.
        /// </summary>
        internal HeatmapCollection(HeatmapLayer heatmapLayer)
        {
            Heatmaps = new List<Heatmap>();

            Layer = heatmapLayer;
        }

        /// <summary>
        /// The index goes straight to the list, so the valid range is 0 to Count-1; anything else
        /// throws ArgumentOutOfRangeException.
        /// </summary>
        public Heatmap this[int i] => Heatmaps[i];

        public int Count => Heatmaps.Count;

        public void SetData(int heatmapIndex, List<WeightedLatLng> weightedLatLngs)
        {
            // The source is notified only after the helper returns, so it sees the updated data;
            // if the helper throws, no notification is sent.
            HeatmapCollectionExtensions.SetHeatmapData(this, heatmapIndex, weightedLatLngs);
            ((FeatureLayer)Layer).Source.CapturedDataChanged();
        }

        public void Remove(int heatmapIndex)
        {
            HeatmapCollectionExtensions.RemoveHeatmap(this, heatmapIndex);
            ((FeatureLayer)Layer).Source.CapturedDataChanged();
        }

        public void SetVisible(int heatmapIndex, bool visible)
        {
            HeatmapCollectionExtensions.SetHeatmapVisible(this, heatmapIndex, visible);
            ((FeatureLayer)Layer).Source.CapturedDataChanged();
        }
    }
}
