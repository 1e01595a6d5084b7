/*
 * Holds the clusters of one clusterable icon pin layer and gives access to them by index and
 * count. Both internal setters pass this collection and a flag to ClusterableIconPinExtensions,
 * then call dpo on the layer's Source.
 */
#nullable enable
using Calvobex.GoogleMap.DisplaySettings;
using Calvobex.GoogleMap.Features.Clusters;
using System.Collections.Generic;
using System.Diagnostics;
using Calvobex.GoogleMap.FeatureLayers.MarkerLayers;

namespace Calvobex.GoogleMap.Features.Collections.ClusterCollections
{
  public sealed class ClusterableIconPinClusterCollection
  {
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    ClusterableIconPinLayer pinLayer;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    List<Cluster> clusters;

    internal ClusterableIconPinLayer PinLayer
    {
      get => pinLayer;
      private set => pinLayer = value;
    }

    internal List<Cluster> Clusters
    {
      get => clusters;
      private set => clusters = value;
    }

    internal ClusterableIconPinClusterCollection(ClusterableIconPinLayer layer)
    {
      PinLayer = layer;
      // Starts empty, so Count is zero and any indexer call throws until clusters are added.
      Clusters = new List<Cluster>();
    }

    public Cluster this[int i] => Clusters[i];

    public int Count => Clusters.Count;

    public DisplayModeOption GetDisplayMode(int clusterIndex)
    {
      // An index outside 0 to Count minus 1 throws ArgumentOutOfRangeException from the list.
      return Clusters[clusterIndex].DisplayMode;
    }

    internal void SetClustersVisible(bool visible)
    {
      ClusterableIconPinExtensions.SendIconClusterFlag(this, visible);
      PinLayer.Source.dpo();
    }

    internal void SetClustersHighlighted(bool highlighted)
    {
      ClusterableIconPinExtensions.SendIconClusterToggle(this, highlighted);
      PinLayer.Source.dpo();
    }

  }
}
