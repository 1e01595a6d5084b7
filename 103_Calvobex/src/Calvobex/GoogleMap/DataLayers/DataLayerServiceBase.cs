using System.Threading.Tasks;

namespace Calvobex.GoogleMap.DataLayers
{
    /// <summary>
    /// Keeps a local copy of each overlay state so the getters can answer before the map connection
    /// is ready.
    /// </summary>
    public abstract class DataLayerServiceBase
    {
        readonly RemoteControlProxy _mapService;

        /// <summary>
        /// Default Constructor
        /// </summary>
        /// <param name="mapService">map service</param>
        /// <param name="eventRaiser">data feature event raiser</param>
        internal DataLayerServiceBase(RemoteControlProxy mapService, DataFeatureEventRaiser eventRaiser)
        {
            _mapService = mapService;
        }

        private bool _isTrafficLayerEnabled = false;

        /// <summary>
        /// Set whether to enable Traffic layer
        /// </summary>
        /// <param name="enable">true to enable, otherwise false</param>
        public void SetTrafficLayerEnable(bool enable)
        {
            // The cached value is stored before the remote call, so a later getter with no ready
            // connection returns this requested state.
            _isTrafficLayerEnabled = enable;
            _mapService.SetFlagEighteen(_isTrafficLayerEnabled);
            // The flag alone does not redraw the map; RefreshLayer makes the change show.
            _mapService.Connection.RefreshLayer();
        }

        private bool _isTransitLayerEnabled = false;

        /// <summary>
        /// Async method to check if Transit Layer is enabled
        /// </summary>
        /// <returns>true if yes otherwise false</returns>
        public async Task<bool> GetTransitLayerEnableAsync()
        {
            // When the connection is not ready the last value set or read is returned, which
            // starts as false.
            if (_mapService.Connection.IsReady)
                _isTransitLayerEnabled = await _mapService.GetFlagElevenAsync();

            return _isTransitLayerEnabled;
        }

        private bool _isBicyclingLayerEnabled = false;

        /// <summary>
        /// Set whether to enable Transit layer
        /// </summary>
        /// <param name="enable">true to enable, otherwise false</param>
        public void SetTransitLayerEnable(bool enable)
        {
            _isTransitLayerEnabled = enable;
            _mapService.SetFlagNineteen(_isTransitLayerEnabled);
            _mapService.Connection.RefreshLayer();
        }

        /// <summary>
        /// Async method to check if Bicycling Layer is enabled
        /// </summary>
        /// <returns>true if yes otherwise false</returns>
        public async Task<bool> GetBicyclingLayerEnableAsync()
        {
            // A successful read overwrites the cached value, so the cache follows the map rather
            // than the last set call.
            if (_mapService.Connection.IsReady)
                _isBicyclingLayerEnabled = await _mapService.GetFlagTwelveAsync();

            return _isBicyclingLayerEnabled;
        }
    }
}
