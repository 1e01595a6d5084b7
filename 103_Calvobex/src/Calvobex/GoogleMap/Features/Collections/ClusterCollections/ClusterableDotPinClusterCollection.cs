/*
 * Holds a clusterable dot-pin layer's clusters and lets callers read or restyle each one. Every
 * method first asserts that the layer's source is initialized. Changes are passed on through the
 * DotPinClusterExtensions notification calls.
 */
using Calvobex.GoogleMap.DisplaySettings;
using Calvobex.GoogleMap.DisplaySettings.Clusters;
using Calvobex.GoogleMap.Features.Clusters;
using System.Collections.Generic;
using System;
using Calvobex.GoogleMap.FeatureLayers.MarkerLayers;

namespace Calvobex.GoogleMap.Features.Collections.ClusterCollections
{
	public sealed class ClusterableDotPinClusterCollection
	{
		internal ClusterableDotPinLayer Layer { get; private set; }

		internal List<Cluster> Clusters { get; private set; }

		public Cluster this[int i]
		{
			get
			{
				//Index out of range will throw an exception.
				return this.Clusters[i];
			}
		}

		public int Count
		{
			get { return this.Clusters.Count; }
		}


		internal ClusterableDotPinClusterCollection(ClusterableDotPinLayer clusterableDotPinLayer)
		{
			this.Layer = clusterableDotPinLayer;
			// Starts empty, so Count is zero and any index throws until clusters are added.
			this.Clusters = new List<Cluster>();
		}

		public DisplayModeOption GetDisplayMode(int clusterIndex)
		{
			this.Layer.Source.AssertLayerInitialized();
			return this.Clusters[clusterIndex].DisplayMode;
		}

		/// <summary>
		/// Being async void, callers cannot await it, and failures after the await do not reach
		/// them.
		/// </summary>
		public async void SetDisplayModeAsync(int clusterIndex, DisplayModeOption displayMode)
		{
			this.Layer.Source.AssertLayerInitialized();
			var isClusterHidden = !this.Clusters[clusterIndex].Visible;
			// Hidden clusters return early, keeping their stored display mode unchanged.
			if (isClusterHidden)
			{
				return;
			}
			var clusterSize = await DotPinClusterExtensions.GetDotClusterSizeOptionAsync(this, clusterIndex);
			ClusterDisplaySettings displaySettings = this.Layer.GetClusterableDotPinDisplaySettings(displayMode);
			var colorEntry = new ClusterColorEntry
			{
				SizeOption = clusterSize,
				Color = displaySettings.GetClusterColor(clusterSize)
			};
			var imagePath = MarkerImageCache.GetSymbolImagePath(colorEntry);
			// The size factor serves as both width and height, truncated to int.
			var size = ClusterSizeLookup.GetSizeFactor(clusterSize);
			// The mode is stored only after the image and size lookups complete.
			Clusters[clusterIndex].DisplayMode = displayMode;

			DotPinClusterExtensions.NotifyDotClusterStyleUpdated(this, clusterIndex, imagePath, (int)size, (int)size);
		}

		internal void SetClusterVisibility(int clusterIndex, bool showMarker)
		{
			this.Layer.Source.AssertLayerInitialized();
			DotPinClusterExtensions.NotifyDotClusterState(this, clusterIndex, showMarker);
		}

		internal void ApplyVisibility(bool showMarker)
		{
			this.Layer.Source.AssertLayerInitialized();
			DotPinClusterExtensions.NotifyDotClusterFlagChanged(this, showMarker);

		}

	}
}
