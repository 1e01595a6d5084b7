/*
 * Wraps the map's data layer: each public operation builds a script command with its arguments,
 * sends it through the map script handler and awaits the result. Except for the calls that return
 * early on empty input, every operation first invokes the optional callback given at construction.
 * A local list of features is kept beside the script's data; index lookups read it, and the
 * removal methods trim it after the script call, though nothing in this class adds to it. GeoJSON
 * text, whether read from a file or passed in, and serialized feature geometry are encoded before
 * being handed to the script.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Threading.Tasks;
using System.Web.Script.Serialization;
using Calvobex.GoogleMap.Events;
using Calvobex.GoogleMap.Exceptions;
using Calvobex.GoogleMap.FeatureLayers;
using Calvobex.GoogleMap.Features.Collections;
using Calvobex.GoogleMap.Helpers;
using Calvobex.GoogleMap.Places;

namespace Calvobex.GoogleMap.Data
{
    /// <summary>
    /// Google maps JavaScript data service api
    /// </summary>
    /// <remarks>
    /// See: https://developers.google.com/maps/documentation/javascript/examples/layer-data
    /// </remarks>
    public sealed class DataService
    {
        /// <summary>
        /// Runs at the start of most operations, before any script command; it may be null, so
        /// every call site uses the null-conditional invoke.
        /// </summary>
        private readonly Action _loadFeatures;
        private readonly IMapScriptHandler _map;
        /// <summary>
        /// Turns a feature's geometry into JSON text for AddFeatureAsync.
        /// </summary>
        private readonly JavaScriptSerializer _serializer;

        /// <summary>
        /// Create <see cref="DataService"/> instance
        /// </summary>
        /// <param name="loadFeatures">Optional action</param>
        internal DataService(Action loadFeatures, IMapScriptHandler map)
        {
            _loadFeatures = loadFeatures;
            _map = map;
            _features = new List<DataFeature>();
            _serializer = new JavaScriptSerializer();
        }

        /// <summary>
        /// The removal methods pass an index to the script and then remove the entry at that same
        /// position here, so the indexes used by callers are meant to match this list's order.
        /// </summary>
        internal List<DataFeature> _features { get; private set; }

        /// <summary>
        /// Get feature count
        /// </summary>
        public int GetFeaturesCount()
        {
            return _features.Count;
        }

        /// <summary>
        /// Get feature index
        /// </summary>
        /// <returns>Feature index else -1</returns>
        public int GetFeatureIndex(DataFeature feature)
        {
            // Returns -1 when the feature is not in the local list.
            return _features.IndexOf(feature);
        }

        /// <summary>
        /// Get 
        /// </summary>
        public DataFeature GetFeature(int index)
        {
            // Out-of-range indexes return null instead of throwing; with three features, index 2
            // returns the last one, while 3 or -1 return null.
            if (_features.Count > 0 && index > -1 && index < _features.Count)
            {
                return _features[index];
            }
            return null;
        }

        /// <summary>
        /// Load geojson async
        /// </summary>
        public async Task LoadGeoJsonFromWebAsync(string url)
        {
            // A null or empty url returns at once, without running the callback or any script.
            if (string.IsNullOrEmpty(url))
                return;

            _loadFeatures?.Invoke();

            var command = JavaScriptCommands.DataLoadGeoJsonFromWebAsync;
            object[] param = { url };

            await _map.ExecuteScriptAsync(command, param);
        }

        /// <summary>
        /// Load geojson async
        /// </summary>
        public async Task LoadGeoJsonFromFileAsync(string filePath)
        {
            if (string.IsNullOrEmpty(filePath))
                return;

            _loadFeatures?.Invoke();

            // Reads the whole file synchronously; if the file is missing the exception is thrown
            // after the callback has already run but before any script command.
            var geoJsonStr = File.ReadAllText(filePath);
            // After encoding, the file text goes through the same add-GeoJSON command as
            // AddGeoJsonAsync, so the two methods differ only in where the text comes from.
            var json = JavaScriptCommands.Empty.Encode(geoJsonStr);
            var command = JavaScriptCommands.DataAddGeoJsonAsync;
            object[] param = { json };

            await _map.ExecuteScriptAsync(command, param);
        }

        /// <summary>
        /// Add geojson async
        /// </summary>
        public async Task AddGeoJsonAsync(string geoJsonStr)
        {
            if (string.IsNullOrEmpty(geoJsonStr))
                return;

            _loadFeatures?.Invoke();

            geoJsonStr = JavaScriptCommands.Empty.Encode(geoJsonStr);
            var command = JavaScriptCommands.DataAddGeoJsonAsync;
            object[] param = { geoJsonStr };

            await _map.ExecuteScriptAsync(command, param);
        }

        /// <summary>
        /// Add feature async
        /// </summary>
        public async Task AddFeatureAsync(DataFeature feature)
        {
            _loadFeatures?.Invoke();

            // The feature is not checked for null, so a null argument fails here, after the
            // callback has run.
            var geometry = _serializer.Serialize(feature._getGeometry());

            geometry = JavaScriptCommands.Empty.Encode(geometry);
            var command = JavaScriptCommands.DataAddFeatureAsync;
            object[] param = { geometry };

            await _map.ExecuteScriptAsync(command, param);
        }

        /// <summary>
        /// Override feature style async
        /// </summary>
        public async Task OverrideStyleAsync(int index, StyleOptions styleOptions)
        {
            _loadFeatures?.Invoke();

            var command = JavaScriptCommands.DataOverrideStyleAsync;
            // The index selects the feature on the script side; the style travels as the hex form
            // produced with argument 0, the same value GetStyleAsync passes when it rebuilds
            // options from the script result.
            object[] param = { index, styleOptions._getHex(0) };

            await _map.ExecuteScriptAsync(command, param);
        }

        /// <summary>
        /// Set style async
        /// </summary>
        public async Task SetStyleAsync(StyleOptions styleOptions)
        {
            _loadFeatures?.Invoke();

            var command = JavaScriptCommands.DataSetStyleAsync;
            object[] param = { styleOptions._getHex(0) };

            await _map.ExecuteScriptAsync(command, param);
        }

        /// <summary>
        /// Revert feature style async
        /// </summary>
        public async Task RevertStyleAsync(int index)
        {
            _loadFeatures?.Invoke();

            var command = JavaScriptCommands.DataRevertStyleAsync;
            object[] param = { index };

            await _map.ExecuteScriptAsync(command, param);
        }

        /// <summary>
        /// Revert feature styles async
        /// </summary>
        public async Task RevertAllStylesAsync()
        {
            _loadFeatures?.Invoke();

            var command = JavaScriptCommands.DataRevertAllStylesAsync;

            await _map.ExecuteScriptAsync(command);
        }

        /// <summary>
        /// Get feature styles async
        /// </summary>
        public async Task<StyleOptions> GetStyleAsync()
        {
            _loadFeatures?.Invoke();

            var command = JavaScriptCommands.DataGetStyleAsync;

            var hex = await _map.ExecuteScriptAsync(command);

            StyleOptions options = null;

            // An empty result from the script means no style is set, so the method returns null
            // rather than an options object.
            if (hex != JavaScriptCommands.EmptyString)
            {
                options = new StyleOptions(hex, 0);
            }

            return options;
        }

        /// <summary>
        /// Remove feature async
        /// </summary>
        public async Task RemoveFeatureAsync(int index)
        {
            _loadFeatures?.Invoke();

            var command = JavaScriptCommands.DataRemoveFeatureAsync;
            object[] param = { index };

            await _map.ExecuteScriptAsync(command, param);

            // The script removal runs first, and the local entry is removed only if the index is
            // below the count; with two features, index 1 removes the second, while index 2 leaves
            // the list unchanged.
            if (_features.Count > index)
            {
                _features[index].Clear();
                _features.RemoveAt(index);
            }
        }

        /// <summary>
        /// Remove all features async
        /// </summary>
        public async Task RemoveAllFeaturesAsync()
        {
            _loadFeatures?.Invoke();

            var command = JavaScriptCommands.DataRemoveAllFeaturesAsync;

            await _map.ExecuteScriptAsync(command);

            // Walks from the end so that RemoveAt never shifts entries still to be visited; with
            // three features it clears and removes indexes 2, 1 and 0, leaving the list empty.
            var index = _features.Count - 1;

            for (; index >= 0; index--)
            {
                _features[index].Clear();
                _features.RemoveAt(index);
            }
        }
    }
}
