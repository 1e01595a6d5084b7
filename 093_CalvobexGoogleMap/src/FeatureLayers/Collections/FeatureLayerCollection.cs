/*
 * Keeps a registry of map feature layers keyed by ID and keeps it in step with the script side of
 * the map. Each AddXxxLayerAsync method calls InitScript, builds a layer of one concrete type,
 * records it in the dictionary and then asks ExecHelper to create it by ID and numeric type. The
 * GetXxxLayer methods look a layer up and cast it to the requested type. Removal first empties the
 * layer's own feature collection and only then drops it from the dictionary. RemoveAllAsync
 * repeats this for every key.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;

using Calvobex.GoogleMap.Exceptions;
using Calvobex.GoogleMap.Features.Collections.MarkerCollections;
using Calvobex.GoogleMap.FeatureLayers.AdvancedMarkerLayers;
using Calvobex.GoogleMap.FeatureLayers.MarkerLayers;

namespace Calvobex.GoogleMap.FeatureLayers.Collections
{
    public sealed partial class FeatureLayerCollection
    {
        /// <summary>
        /// Layer ID to layer, for every type of layer. Keys are unique, so each ID can be held by
        /// only one layer of any type at a time.
        /// </summary>
        private readonly Dictionary<string, FeatureLayer> _dict;
        /// <summary>
        /// Every Add and Remove method calls this first. The same delegate is handed to each new
        /// layer.
        /// </summary>
        internal Action InitScript { get; private set; }
        /// <summary>
        /// Shared with every layer created here, so the collection and its layers issue script
        /// calls through the same helper.
        /// </summary>
        internal ExecuteScriptHelper ExecHelper { get; private set; }

        /// <summary>
        /// Only code inside the assembly can create the collection, and it must supply both the
        /// init delegate and the script helper.
        /// </summary>
        internal FeatureLayerCollection(Action initScript, ExecuteScriptHelper exec)
        {
            _dict = new Dictionary<string, FeatureLayer>();

            this.InitScript = initScript;
            this.ExecHelper = exec;
        }

        /// <summary>
        /// Records the layer before the script call is awaited. If DoAddFeatureLayerAsync then
        /// fails, the layer stays in the dictionary.
        /// </summary>
        private async Task DoAddJsAsync(FeatureLayer layer)
        {
            // Dictionary.Add throws ArgumentException on a duplicate ID and ArgumentNullException
            // on a null ID. Either way the script call below never runs.
            _dict.Add(layer.Id, layer);

            // The layer type is sent as its integer enum value, not its name.
            await this.ExecHelper.DoAddFeatureLayerAsync(layer.Id, (int)layer.Type);
        }

        /// <summary>
        /// Every Add method below follows the same order: InitScript, construct, register, script
        /// call. For example, AddCircleLayerAsync("c1") stores the CircleLayer under "c1" and sends
        /// "c1" with (int)EFeatureLayerType.CircleLayer. A second call with "c1" still runs
        /// InitScript and builds a layer, then throws from Add.
        /// </summary>
        public async Task<HeatmapLayer> AddHeatmapLayerAsync(string layerId)
        {
            this.InitScript();

            // The new layer gets this collection's init delegate and helper, so its own feature
            // calls go through the same script setup.
            var layer = new HeatmapLayer(this.InitScript, this.ExecHelper, layerId, null);
            await this.DoAddJsAsync(layer);

            return layer;
        }

        public async Task<PolylineLayer> AddPolylineLayerAsync(string layerId)
        {
            this.InitScript();

            var layer = new PolylineLayer(this.InitScript, this.ExecHelper, layerId, null);
            await this.DoAddJsAsync(layer);

            return layer;
        }

        public async Task<PolygonLayer> AddPolygonLayerAsync(string layerId)
        {
            this.InitScript();

            var layer = new PolygonLayer(this.InitScript, this.ExecHelper, layerId, null);
            await this.DoAddJsAsync(layer);

            return layer;
        }

        public async Task<CircleLayer> AddCircleLayerAsync(string layerId)
        {
            this.InitScript();

            var layer = new CircleLayer(this.InitScript, this.ExecHelper, layerId, null);
            await this.DoAddJsAsync(layer);
            
            return layer;
        }

        public async Task<RectangleLayer> AddRectangleLayerAsync(string layerId)
        {
            this.InitScript();

            var layer = new RectangleLayer(this.InitScript, this.ExecHelper, layerId, null);
            await this.DoAddJsAsync(layer);
            
            return layer;
        }

        public async Task<IconLayer> AddIconLayerAsync(string layerId)
        {
            this.InitScript();

            var layer = new IconLayer(this.InitScript, this.ExecHelper, layerId, null);
            await this.DoAddJsAsync(layer);
            
            return layer;
        }

        public async Task<BubblePinLayer> AddBubblePinLayerAsync(string layerId)
        {
            this.InitScript();

            var layer = new BubblePinLayer(this.InitScript, this.ExecHelper, layerId, null);
            await this.DoAddJsAsync(layer);
            
            return layer;
        }

        public async Task<FoamPinLayer> AddFoamPinLayerAsync(string layerId)
        {
            this.InitScript();

            var layer = new FoamPinLayer(this.InitScript, this.ExecHelper, layerId, null);
            await this.DoAddJsAsync(layer);
            
            return layer;
        }

        public async Task<BallPinLayer> AddBallPinLayerAsync(string layerId)
        {
            this.InitScript();

            var layer = new BallPinLayer(this.InitScript, this.ExecHelper, layerId, null);
            await this.DoAddJsAsync(layer);
            
            return layer;
        }

        public async Task<AdvancedPinLayer> AddAdvancedPinLayerAsync(string layerId)
        {
            this.InitScript();

            var layer = new AdvancedPinLayer(this.InitScript, this.ExecHelper, layerId, null);
            await this.DoAddJsAsync(layer);

            return layer;
        }

        public async Task<SvgPinLayer> AddSvgPinLayerAsync(string layerId)
        {
            this.InitScript();

            var layer = new SvgPinLayer(this.InitScript, this.ExecHelper, layerId, null);
            await this.DoAddJsAsync(layer);
            
            return layer;
        }

        public async Task<GlyphPinLayer> AddGlyphPinLayerAsync(string layerId)
        {
            this.InitScript();

            var layer = new GlyphPinLayer(this.InitScript, this.ExecHelper, layerId, null);
            await this.DoAddJsAsync(layer);
            
            return layer;
        }

        /// <summary>
        /// Gets the heatmap layer.
        /// </summary>
        /// <param name="layerId">The heatmap layer ID.</param>
        public HeatmapLayer GetHeatmapLayer(string layerId)
        {
            // Every Get method throws KeyNotFoundException for an unknown ID. It throws
            // InvalidCastException if the ID belongs to a layer of another type. No Get method
            // calls InitScript.
            return (HeatmapLayer)_dict[layerId];
        }

        /// <summary>
        /// Gets the polyline layer.
        /// </summary>
        /// <param name="layerId">The polyline layer ID.</param>
        public PolylineLayer GetPolylineLayer(string layerId)
        {
            return (PolylineLayer)_dict[layerId];
        }

        /// <summary>
        /// Gets the polygon layer.
        /// </summary>
        /// <param name="layerId">The polygon layer ID.</param>
        public PolygonLayer GetPolygonLayer(string layerId)
        {
            return (PolygonLayer)_dict[layerId];
        }

        /// <summary>
        /// Gets the circle layer.
        /// </summary>
        /// <param name="layerId">The circle layer ID.</param>
        public CircleLayer GetCircleLayer(string layerId)
        {
            return (CircleLayer)_dict[layerId];
        }

        /// <summary>
        /// Gets the rectangle layer.
        /// </summary>
        /// <param name="layerId">The rectangle layer ID.</param>
        public RectangleLayer GetRectangleLayer(string layerId)
        {
            return (RectangleLayer)_dict[layerId];
        }

        /// <summary>
        /// Gets the icon layer.
        /// </summary>
        /// <param name="layerId">The icon layer ID.</param>
        public IconLayer GetIconLayer(string layerId)
        {
            return (IconLayer)_dict[layerId];
        }

        /// <summary>
        /// Gets the bubble pin layer.
        /// </summary>
        /// <param name="layerId">The bubble pin layer ID.</param>
        public BubblePinLayer GetBubblePinLayer(string layerId)
        {
            return (BubblePinLayer)_dict[layerId];
        }

        /// <summary>
        /// Gets the foam pin layer.
        /// </summary>
        /// <param name="layerId">The foam pin layer ID.</param>
        public FoamPinLayer GetFoamPinLayer(string layerId)
        {
            return (FoamPinLayer)_dict[layerId];
        }

        /// <summary>
        /// Gets the ball pin layer.
        /// </summary>
        /// <param name="layerId">The ball pin layer ID.</param>
        public BallPinLayer GetBallPinLayer(string layerId)
        {
            return (BallPinLayer)_dict[layerId];
        }

        /// <summary>
        /// Gets the advanced pin layer.
        /// </summary>
        /// <param name="layerId">The advanced pin layer ID.</param>
        public AdvancedPinLayer GetAdvancedPinLayer(string layerId)
        {
            return (AdvancedPinLayer)_dict[layerId];
        }

        /// <summary>
        /// Gets the svg pin layer.
        /// </summary>
        /// <param name="layerId">The svg pin layer ID.</param>
        public SvgPinLayer GetSvgPinLayer(string layerId)
        {
            return (SvgPinLayer)_dict[layerId];
        }

        /// <summary>
        /// Gets the glyph pin layer.
        /// </summary>
        /// <param name="layerId">The glyph pin layer ID.</param>
        public GlyphPinLayer GetGlyphPinLayer(string layerId)
        {
            return (GlyphPinLayer)_dict[layerId];
        }

        /// <summary>
        /// Public entry point. It runs InitScript once and then delegates to DoRemoveAsync, which
        /// skips InitScript.
        /// </summary>
        public async Task RemoveAsync(string layerId)
        {
            this.InitScript();

            await this.DoRemoveAsync(layerId);
        }

        /// <summary>
        /// Throws KeyNotFoundException for an unknown ID. The layer's features are removed before
        /// its dictionary entry, so if clearing throws, the layer stays registered and can be found
        /// again.
        /// </summary>
        internal async Task DoRemoveAsync(string layerId)
        {
            var layer = _dict[layerId];
            // The switch uses layer.Type to pick the class to cast to. A layer whose Type does not
            // match its real class would throw InvalidCastException here.
            switch (layer.Type)
            {
                case EFeatureLayerType.HeatmapLayer:
                    // Each case empties that layer's own Collection and awaits it, so every
                    // feature is gone before the entry is removed.
                    await ((HeatmapLayer)layer).Collection.RemoveAllAsync();
                    break;
                case EFeatureLayerType.PolylineLayer:
                    await ((PolylineLayer)layer).Collection.RemoveAllAsync();
                    break;
                case EFeatureLayerType.PolygonLayer:
                    await ((PolygonLayer)layer).Collection.RemoveAllAsync();
                    break;
                case EFeatureLayerType.CircleLayer:
                    await ((CircleLayer)layer).Collection.RemoveAllAsync();
                    break;
                case EFeatureLayerType.RectangleLayer:
                    await ((RectangleLayer)layer).Collection.RemoveAllAsync();
                    break;
                case EFeatureLayerType.IconLayer:
                    await ((IconLayer)layer).Collection.RemoveAllAsync();
                    break;
                case EFeatureLayerType.BubblePinLayer:
                    await ((BubblePinLayer)layer).Collection.RemoveAllAsync();
                    break;
                case EFeatureLayerType.FoamPinLayer:
                    await ((FoamPinLayer)layer).Collection.RemoveAllAsync();
                    break;
                case EFeatureLayerType.BallPinLayer:
                    await ((BallPinLayer)layer).Collection.RemoveAllAsync();
                    break;
                case EFeatureLayerType.AdvancedPinLayer:
                    await ((AdvancedPinLayer)layer).Collection.RemoveAllAsync();
                    break;
                case EFeatureLayerType.SvgPinLayer:
                    await ((SvgPinLayer)layer).Collection.RemoveAllAsync();
                    break;
                case EFeatureLayerType.GlyphPinLayer:
                    await ((GlyphPinLayer)layer).Collection.RemoveAllAsync();
                    break;
                default:
                    // A Type with no case leaves the layer in the dictionary and throws.
                    throw new FeatureLayerNotSupportedException();
            }

            // Reached only after the layer's collection has been cleared.
            _dict.Remove(layerId);
        }

        /// <summary>
        /// Calls InitScript once for the whole batch. After that, removal goes through the internal
        /// DoRemoveAsync, which does not call it again.
        /// </summary>
        public async Task RemoveAllAsync()
        {
            this.InitScript();

            // Takes a copy of the keys because DoRemoveAsync removes entries while the loop runs.
            // Enumerating _dict.Keys directly would throw InvalidOperationException after the
            // first removal.
            var keys = _dict.Keys.ToList();
            foreach (var key in keys)
            {
                // Layers are removed one at a time in the snapshot's order. A throw stops the loop
                // and leaves the remaining layers registered.
                await this.DoRemoveAsync(key);
            }

            // Reached only when every removal succeeded, so the dictionary ends up empty.
            _dict.Clear();
        }

        /// <summary>
        /// A plain lookup with no script call. It lets callers check an ID before Get or Add, which
        /// would otherwise throw on a missing or duplicate ID.
        /// </summary>
        public bool ContainsLayer(string layerId)
        {
            return _dict.ContainsKey(layerId);
        }
    }
}
