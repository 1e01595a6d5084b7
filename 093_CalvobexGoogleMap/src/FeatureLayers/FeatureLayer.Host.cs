// Rest of the partial class FeatureLayer (not in the repository; written from its callers): the layer's settings
// by mode and its link to the map's page, under the names the layers and their collections use.
using System;
using Calvobex.GoogleMap.DisplaySettings;
using Calvobex.GoogleMap.Features.Collections.MarkerCollections;

namespace Calvobex.GoogleMap.FeatureLayers
{
    public abstract partial class FeatureLayer
    {
        internal FeatureDisplaySettings GetDisplaySettings() => DisplaySettings[(int)EFeatureDisplayMode.Normal];

        internal FeatureDisplaySettings GetHighlightDisplaySettings() => DisplaySettings[(int)EFeatureDisplayMode.Highlight];

        /// <summary>The layer's settings for the mode, which a feature without settings of its own takes.</summary>
        internal FeatureDisplaySettings GetDefaultDisplaySettings(EFeatureDisplayMode displayMode) => GetDisplaySettings(displayMode);

        /// <summary>Checks that the map is ready before the layer changes (the map's check, handed in as Initialize).</summary>
        internal void ThrowIfRemoved() => Initialize();
        internal void EnsureValidState() => Initialize();
        internal Action collectionReadyAction => Initialize;
        internal Action SetMapUpdate => Initialize;

        /// <summary>The map's page-script runner.</summary>
        internal MapInstance Map => MapInstance;
        internal MapInstance gMapView => MapInstance;

        /// <summary>The page's functions for the layer's features.</summary>
        internal ScriptLibrary ApiScriptLibrary { get; } = new ScriptLibrary();
    }
}
