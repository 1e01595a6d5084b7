/*
 * Extension methods that pass ball-pin cluster commands to the script source of a collection's
 * BallPinLayer. Each method casts BallPinLayer to FeatureLayer and calls its Source with a command
 * name and an argument array whose first element is always the layer's Id. GetClusterSizeAsync is
 * the only one that awaits a result, which it converts to ClusterSizeOption. The Post methods
 * start ExecuteStringAsync and return without awaiting it, so callers get no result and no
 * completion signal from them.
 */
using System;
using System.Threading.Tasks;

using Calvobex.GoogleMap.DisplaySettings.Clusters;
using Calvobex.GoogleMap.FeatureLayers;
using Calvobex.GoogleMap.Features.Collections.ClusterCollections;

internal static class ClusterBallPinExtensions
{
    /// <summary>
    /// Get an individual <see cref="ClusterSizeOption"/>.
    /// </summary>
    /// <remarks>This function performs an asynchronous read method on the current ClusterFeatureLayer instance</remarks>
    internal static async Task<ClusterSizeOption> GetClusterSizeAsync(this ClusterableBallPinClusterCollection collection, int Index)
    {
        //CMXF_0([l.Id], [Index]) 
        var Result = (ClusterSizeOption)await ((FeatureLayer)collection.BallPinLayer).Source.ExecuteIntAsync("CMXF_0", new object[] { collection.BallPinLayer.Id, Index });
        // The cast from int accepts any value, including one that matches no ClusterSizeOption
        // member, so callers may receive an undefined option.
        return Result;
    }

    /// <summary>
    /// BallPinLayer must be a FeatureLayer at run time, or the cast throws InvalidCastException
    /// before anything is sent; this holds for every method here.
    /// </summary>
    internal static void PostBallPinOption(this ClusterableBallPinClusterCollection collection, int Index, bool Value)
    {
        //CMXF_7([l.Id], [Index], [Value]) 
        ((FeatureLayer)collection.BallPinLayer).Source.ExecuteStringAsync("CMXF_7", new object[] { collection.BallPinLayer.Id, Index, Value });
    }

    internal static void PostBallPinUpdate(this ClusterableBallPinClusterCollection collection, int Index, string value, int cycleColor, int HTMLClusterSizeOption)
    {
        //CMXF_8([l.Id], [Index], [value], [cycleColor], [HTMLClusterSizeOption]) 
        ((FeatureLayer)collection.BallPinLayer).Source.ExecuteStringAsync("CMXF_8", new object[] { collection.BallPinLayer.Id, Index, value, cycleColor, HTMLClusterSizeOption });
    }

    internal static void PostBallPinFlag(this ClusterableBallPinClusterCollection collection, bool value)
    {
        //CMXF_9([l.Id], [value]) 
        ((FeatureLayer)collection.BallPinLayer).Source.ExecuteStringAsync("CMXF_9", new object[] { collection.BallPinLayer.Id, value });
    }

    internal static void PostBallPinToggle(this ClusterableBallPinClusterCollection collection, bool value)
    {
        //CMXF_10([l.Id], [value]) 
        ((FeatureLayer)collection.BallPinLayer).Source.ExecuteStringAsync("CMXF_10", new object[] { collection.BallPinLayer.Id, value });
    }
}
