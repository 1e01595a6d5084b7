/*
 * Keeps a local registry of KML layers keyed by layer id and mirrors each add, update and removal
 * into the page by calling named script functions through the injected executor. Every public
 * method except the indexer and ContainsLayer first runs the ready check. Adds and removals change
 * the dictionary only after the script call returns. URL and option updates change the stored
 * layer before their script call.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;

namespace Calvobex.GoogleMap.Kml
{
    public sealed class KmlLayerCollection
    {
        /// <summary>
        /// Run first by every public operation except the indexer and ContainsLayer; the owner
        /// decides what it checks.
        /// </summary>
        private readonly Action _ensureReady;
        /// <summary>
        /// Takes a script function name and its arguments, and yields the script's string result.
        /// </summary>
        private readonly Func<string, object[], Task<string>> _executeScriptAsync;

        internal Dictionary<string, KmlLayer> Layers { get; private set; }

        public KmlLayer this[string layerId] { get => Layers[layerId]; }

        internal KmlLayerCollection(Action ensureReady, Func<string, object[], Task<string>> executeScriptAsync)
        {
            _ensureReady = ensureReady;
            _executeScriptAsync = executeScriptAsync;
            Layers = new Dictionary<string, KmlLayer>();
        }

        public bool ContainsLayer(string layerId) => Layers.ContainsKey(layerId);

        public async Task<KmlLayer> AddLayerAsync(string layerId, string url)
        {
            _ensureReady();

            // Both null and empty values raise ArgumentNullException, with no parameter name.
            if (string.IsNullOrEmpty(layerId) || string.IsNullOrEmpty(url))
            {
                throw new ArgumentNullException();
            }
            return await AddLayerCoreAsync(new KmlLayer(layerId, url));
        }

        public async Task<KmlLayer> AddLayerAsync(string layerId, string url, KmlLayerOptions options)
        {
            _ensureReady();

            if (string.IsNullOrEmpty(layerId) || string.IsNullOrEmpty(url))
            {
                throw new ArgumentNullException();
            }
            return await AddLayerCoreAsync(new KmlLayer(layerId, url, options));
        }

        public async Task SetLayerUrlAsync(string layerId, string url)
        {
            KmlLayer layer;
            _ensureReady();

            // An unknown id throws KeyNotFoundException here, before any state or script is
            // touched.
            layer = Layers[layerId];
            // The local status and URL are changed before the script call, so they already hold
            // the new values if that call fails.
            layer.Status = EKmlLayerStatus.Unknown;
            layer.UpdateUrl(url);
            await _executeScriptAsync(
                "window.Calvobex.GoogleMap.API.KmlLayer.setLayerUrl", 
                new object[2]
                {
                    layerId,
                    url
                });
        }

        public async Task SetLayerOptionsAsync(string layerId, KmlLayerOptions options)
        {
            KmlLayer layer;
            _ensureReady();

            layer = Layers[layerId];
            layer.UpdateOptions(options);
            // The values sent are read back from the layer after UpdateOptions, so they reflect
            // what the layer stores rather than the raw argument.
            await _executeScriptAsync(
                "window.Calvobex.GoogleMap.API.KmlLayer.setLayerOptions", 
                new object[5]
                {
                    layer.LayerId,
                    layer.GetOptions().Clickable,
                    layer.GetOptions().PreserveViewport,
                    layer.GetOptions().ScreenOverlays,
                    layer.GetOptions().ZIndex
                });
        }

        public async Task<KmlLayerMetadata> GetLayerMetadataAsync(string layerId)
        {
            _ensureReady();

            // There is no registry lookup, so an id this collection does not hold is still passed
            // to the script.
            string json = await _executeScriptAsync(
                "window.Calvobex.GoogleMap.API.KmlLayer.getLayerMetadata", 
                new object[1]
                {
                    layerId
                });
            return new KmlLayerMetadata(json, 0);
        }

        public async Task RemoveLayerAsync(string layerId)
        {
            _ensureReady();

            await RemoveLayerCoreAsync(layerId);
        }

        public async Task RemoveAllLayersAsync()
        {
            _ensureReady();

            // The keys are copied because each removal edits the dictionary, and enumerating Keys
            // directly while it changes would throw. A failing removal stops the loop and leaves
            // the later layers registered.
            foreach (string layerId in Layers.Keys.ToList())
            {
                await RemoveLayerCoreAsync(layerId);
            }
        }

        private async Task<KmlLayer> AddLayerCoreAsync(KmlLayer layer)
        {
            _ = await _executeScriptAsync(
                "window.Calvobex.GoogleMap.API.KmlLayer.addLayer", 
                new object[6]
                {
                    layer.LayerId,
                    layer.GetUrl(),
                    layer.GetOptions().Clickable,
                    layer.GetOptions().PreserveViewport,
                    layer.GetOptions().ScreenOverlays,
                    layer.GetOptions().ZIndex
                });
            // Runs after the script call; Dictionary.Add throws ArgumentException if the id is
            // already registered.
            Layers.Add(layer.LayerId, layer);
            return layer;
        }

        private async Task RemoveLayerCoreAsync(string layerId)
        {
            _ = await _executeScriptAsync(
                "window.Calvobex.GoogleMap.API.KmlLayer.removeLayer", 
                new object[1]
                {
                    layerId
                });
            // Remove simply returns false for an absent id, so removing an unknown id does not
            // throw on this side.
            Layers.Remove(layerId);
        }
    }
}
