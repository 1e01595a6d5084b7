// Rest of the partial class FeatureLayerCollection (not in the repository; written from Map.xaml.cs): the layers as
// a list, and the layers as GetMapImageAsync sends them for drawing.
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;

namespace Calvobex.GoogleMap.FeatureLayers.Collections
{
    public sealed partial class FeatureLayerCollection
    {
        /// <summary>The map's layers in the order they were added.</summary>
        public ObservableCollection<FeatureLayer> FeatureLayers => new ObservableCollection<FeatureLayer>(_dict.Values);

        /// <summary>Each layer as {id, type} and whether it is visible (a layer without GetVisible counts as visible).</summary>
        internal Tuple<List<object>, List<bool>> GetProcessedFeatureLayers()
        {
            var layers = _dict.Values.ToList();
            return Tuple.Create(
                layers.Select(l => (object)new { id = l.Id, type = l.Type.ToString() }).ToList(),
                layers.Select(l => l.GetType().GetMethod("GetVisible")?.Invoke(l, null) as bool? ?? true).ToList());
        }
    }
}
