/*
 * Extension methods that pass bubble-pin cluster commands through the Source of a collection's
 * PinLayer, cast to FeatureLayer, with PinLayer's Id as the first argument. They mirror the
 * ball-pin extensions. GetBubbleClusterSizeAsync awaits an integer and casts it to
 * ClusterSizeOption. The other methods start ExecuteStringAsync without awaiting it.
 * PostBubbleColors is the only method that builds its own payload: it turns the layer's
 * ClusterDisplaySettings colors into one image path per size option and sends them together with
 * ClusterSizeLookup.SizeIndices.
 */
using System;
using System.Linq;
using System.Threading.Tasks;

using Calvobex.GoogleMap.DisplaySettings.Clusters;
using Calvobex.GoogleMap.FeatureLayers;
using Calvobex.GoogleMap.Features.Collections.ClusterCollections;

internal static class ClusterBubblePinExtensions
{
    /// <summary>
    /// Get an individual <see cref="ClusterSizeOption"/>.
    /// </summary>
    /// <remarks>This function performs an asynchronous read method on the current ClusterFeatureLayer instance</remarks>
    internal static async Task<ClusterSizeOption> GetBubbleClusterSizeAsync(this ClusterableBubblePinClusterCollection collection, int Index)
    {
        //CMAF_0([l.Id], [Index]) 
        var Result = (ClusterSizeOption)await ((FeatureLayer)collection.PinLayer).Source.ExecuteIntAsync("CMAF_0", new object[] { collection.PinLayer.Id, Index });
        return Result;
    }

    internal static void PostBubblePinOption(this ClusterableBubblePinClusterCollection collection, int Index, bool Value)
    {
        //CMAF_1([l.Id], [Index], [Value]) 
        ((FeatureLayer)collection.PinLayer).Source.ExecuteStringAsync("CMAF_1", new object[] { collection.PinLayer.Id, Index, Value });
    }

    internal static void PostBubblePinUpdate(this ClusterableBubblePinClusterCollection collection, int Index, string value, int cycleColor, int HTMLClusterSizeOption)
    {
        //CMAF_2([l.Id], [Index], [value], [cycleColor], [HTMLClusterSizeOption])             
        ((FeatureLayer)collection.PinLayer).Source.ExecuteStringAsync("CMAF_2", new object[] { collection.PinLayer.Id, Index, value, cycleColor, HTMLClusterSizeOption });
    }

    /// <summary>
    /// The image paths are built even when the collection is empty; in that case only the send is
    /// skipped.
    /// </summary>
    internal static void PostBubbleColors(this ClusterableBubblePinClusterCollection collection)
    {
        // Enum.GetValues yields every defined member, so the array gets one slot per member;
        // members that share a value take separate slots but write to the same index.
        Array clusterSizeOptions = Enum.GetValues(typeof(ClusterSizeOption));
        string[] ClusterColorStrings = new string[clusterSizeOptions.Length];
        // Indexing by the numeric value needs the members to run from zero without gaps. With
        // members valued 0, 1, 2 and 3, each one fills its own slot of the four. A member valued 4
        // in a four-member enum would throw IndexOutOfRangeException.
        foreach (ClusterSizeOption SizeOption in clusterSizeOptions)
        {
            // Each entry pairs the option with its configured color so that MarkerImageCache can
            // map the pair to an image path.
            ClusterColorEntry ColorAndStart = new ClusterColorEntry() { SizeOption = SizeOption, Color = collection.PinLayer.ClusterDisplaySettings.GetClusterColor(SizeOption) };
            //Force hard overwrite of the colors for all options, starting with 0, 1, 2, 3...
            ClusterColorStrings[(int)SizeOption] = MarkerImageCache.GetSymbolImagePath(ColorAndStart);
        }
        //Protect against attempts to clear all options from behind the API wrapper
        if (collection.Count > 0)
        {
            //CMAF_3([l.Id], [ClusterColorStrings], [gridSizes])
            ((FeatureLayer)collection.PinLayer).Source.ExecuteStringAsync("CMAF_3", new object[] { collection.PinLayer.Id, JsonHelper.SerializeJson<string[]>(ClusterColorStrings).Replace("\"", "¬"), JsonHelper.SerializeJson<int[]>(ClusterSizeLookup.SizeIndices) });
        }
    }

    internal static void PostBubblePinFlag(this ClusterableBubblePinClusterCollection collection, bool value)
    {
        //CMAF_4([l.Id], [value]) 
        ((FeatureLayer)collection.PinLayer).Source.ExecuteStringAsync("CMAF_4", new object[] { collection.PinLayer.Id, value });
    }

    internal static void PostBubblePinToggle(this ClusterableBubblePinClusterCollection collection, bool value)
    {
        //CMAF_5([l.Id], [value]) 
        ((FeatureLayer)collection.PinLayer).Source.ExecuteStringAsync("CMAF_5", new object[] { collection.PinLayer.Id, value });
    }
}
