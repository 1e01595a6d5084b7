using Calvobex.GoogleMap.AutoComplete;
using Calvobex.GoogleMap.DataLayers;
using Calvobex.GoogleMap.Directions;
using Calvobex.GoogleMap.Elevation;
using Calvobex.GoogleMap.FeatureLayers.Collections;
using Calvobex.GoogleMap.Geocoding;
using Calvobex.GoogleMap.GeoData;
using Calvobex.GoogleMap.Geometry;
using Calvobex.GoogleMap.Kml;
using Calvobex.GoogleMap.Languages;
using Calvobex.GoogleMap.Math;
using Calvobex.GoogleMap.Places;

using System;
using System.Drawing;
using System.IO;
using System.Threading.Tasks;
using System.Windows.Forms;

namespace Calvobex.GoogleMap
{
    /// <summary>
    /// Represents a Google map object.
    /// </summary>
    public partial class Map : UserControl, IMapControl
    {
        #region Constructor
        /// <summary>
        /// Initializes a new instance of the <see cref="Map"/> class.
        /// </summary>
        public Map()
        {
            // Populates/Initializes the user interface elements.
            BuildLayout();


            var uniqueIdentifier = Guid.NewGuid();

            StatusText = uniqueIdentifier.ToString();

            canvas = new WebViewBridge(this, ProductInfo.Profile);
            pageCallback = new WebpageCallback(this);
            bridge = new MapEventBinder(this, ProductInfo.Profile);
            eventRouter = new MapScriptBridge(canvas);
            geocodingClient = new GeocodeRequestHandler(canvas);
            directionsClient = new ServiceProxy(canvas);
            dataLayerClient = new RemoteControlProxy(canvas);
            dataLayerStore = new DataFeatureEventRaiser(canvas);

            commandQueue = new ElevationInvoker(canvas);
            jsBridge = new MapWebBridge(this);
            geometryClient = new MapScriptClient(canvas);
            errorReporter = new PlacesSearchDispatcher(canvas);

            actionHandler = new RefreshDelegate(RaiseReady);
            renderer = new MapRenderer(StartOver);

            var address = cachePrefix + "?guid=" + Guid.NewGuid().ToString() + "&sid=mngmap";
            apiKey = address;

            clientId = string.Empty;
            channelName = string.Empty;

            initialHeading = 1;
            centerPoint = new LatLng(51.5074, -0.1278);

            isReady = false;

            hostControl.cpr(ProductInfo.Profile);

            initialZoom = 11;
            mapTypeId = MapTypeIdOption.terrain;

            MapLanguage = LanguageOption.en_US;


            GeocodingService = new GeocodingService(geocodingClient);
            DirectionsService = new DirectionsService(directionsClient);

            MapUtilities.IncrementCounter();
            MathService = new MathService(eventRouter);

            DataLayerService = new DataLayerService(dataLayerClient, dataLayerStore);
            FeatureLayerCollection = new FeatureLayerCollection(canvas);

            KmlLayerCollection = new KmlLayerCollection(canvas);

            isMapTypeControl = false;
            isScaleControlEnabled = false;
            isScrollWheelEnabled = false;
            isBicycleEnabled = false;
            isTransitEnabled = false;
            isFullScreenControlEnabled = false;

            doubleClickZoomEnabled = false;
            draggable = false;
            isDragging = false;

            AutoCompleteService = new AutoCompleteService(eventRouter, dataLayerClient);

            isAutoPanEnabled = false;
            isRelayEnabled = false;
            isDoubleClickZoom = false;

            ElevationService = new ElevationService(commandQueue);
            webView.CoreWebView2InitializationCompleted += OnCoreWebView2InitializationCompleted;
            webView.WebMessageReceived += OnWebMessageReceived;
            GeometryService = new GeometryService(geometryClient);
            PlacesService = new PlacesService(errorReporter);

            // Once all else is loaded setup of the webpage is executed to load google maps.
            Load += OnLoadedAsync;

            IsMapInitialized = false;
        }
        #endregion

        /// <summary>
        /// Clears the cache.
        /// </summary>
        public static void ClearCache()
        {
            MarkerImageCache.ClearCache();
        }

        /// <summary>
        /// Initializes the cache.
        /// </summary>
        internal static void InitializeCache()
        {
            TempFileHelper.afz(cachePrefix);
        }

        /// <summary>
        /// Sets the rotate control enabled or disabled.
        /// </summary>
        /// <param name="enable">If set to <c>true</c>, the map rotate control is enabled, otherwise it is disabled.</param>
        public void SetMapRotateControlEnable(bool enable)
        {
            canvas.EnsureInitialized();

            isMapTypeControl = enable;
            dataLayerClient.SetFlagEight(isMapTypeControl);
        }

        /// <summary>
        /// Asynchronously gets the map scale control enabled or disabled.
        /// </summary>
        /// <returns>
        /// A task that represents the asynchronous operation of getting the map scale control is enabled or disabled.
        /// </returns>
        public async Task<bool> GetMapScaleControlEnableAsync()
        {
            var enabled = (bool)await MapParameters.aa5a();
            isScaleControlEnabled = enabled;
            return enabled;
        }

        /// <summary>
        /// Sets the scale enabled or disabled.
        /// </summary>
        /// <param name="enable">If set to <c>true</c>, the map scale control is enabled, otherwise it is disabled.</param>
        public void SetMapScaleControlEnable(bool enable)
        {
            canvas.EnsureInitialized();
            isScaleControlEnabled = enable;

            dataLayerClient.SetFlagNine(isScaleControlEnabled);
        }

        /// <summary>
        /// Sets the map scroll wheel enabled or disabled.
        /// </summary>
        /// <param name="enable">If set to <c>true</c>, the map scroll wheel control is enabled, otherwise it is disabled.</param>
        public void SetMapScrollWheelEnable(bool enable)
        {
            canvas.EnsureInitialized();
            isScrollWheelEnabled = enable;

            dataLayerClient.SetFlagTen(isScrollWheelEnabled);
        }

        /// <summary>
        /// Asynchronously gets the map streetview control enabled or disabled.
        /// </summary>
        /// <returns>
        /// A task that represents the asynchronous operation of getting the map streetview control is enabled or disabled.
        /// </returns>
        public async Task<bool> GetMapStreetViewControlEnableAsync()
        {
            var enabled = (bool)await MapParameters.aa7b();
            isBicycleEnabled = enabled;
            return enabled;
        }

        /// <summary>
        /// Sets the map streetview control enabled or disabled.
        /// </summary>
        /// <param name="enable">If set to <c>true</c>, the map streetview control is enabled, otherwise it is disabled.</param>
        public void SetMapStreetViewControlEnable(bool enable)
        {
            canvas.EnsureInitialized();
            isBicycleEnabled = enable;

            dataLayerClient.SetFlagEleven(isBicycleEnabled);
        }

        /// <summary>
        /// Asynchronously gets the map zoom control enabled or disabled.
        /// </summary>
        /// <returns>
        /// A task that represents the asynchronous operation of getting the map zoom control is enabled or disabled.
        /// </returns>
        public async Task<bool> GetMapZoomControlEnableAsync()
        {
            var enabled = (bool)await MapParameters.aa9d();
            isTransitEnabled = enabled;
            return enabled;
        }

        /// <summary>
        /// Sets the map zoom control enabled or disabled.
        /// </summary>
        /// <param name="enable">If set to <c>true</c>, the map zoom control is enabled, otherwise it is disabled.</param>
        public void SetMapZoomControlEnable(bool enable)
        {
            canvas.EnsureInitialized();
            isTransitEnabled = enable;

            dataLayerClient.SetFlagTwelve(isTransitEnabled);
        }

        /// <summary>
        /// Sets the map full screen control enabled or disabled.
        /// </summary>
        /// <param name="enable">If set to <c>true</c>, the map full screen control is enabled, otherwise it is disabled.</param>
        public void SetMapFullScreenControlEnable(bool enable)
        {
            canvas.EnsureInitialized();

            isFullScreenControlEnabled = enable;
            dataLayerClient.SetFlagThirteen(isFullScreenControlEnabled);
        }

        /// <summary>
        /// Asynchronously gets the map bounds.
        /// </summary>
        /// <returns>
        /// A task that represents the asynchronous operation of getting the map bounds.
        /// </returns>
        public async Task<LatLngBounds> GetMapBoundsAsync()
        {
            return (LatLngBounds)await MapParameters.aa3c();
        }

        /// <summary>
        /// Asynchronously gets the map image.
        /// </summary>
        /// <returns>
        /// A task that represents the asynchronous operation of getting the map image.
        /// </returns>
        public async Task<Image> GetMapImageAsync()
        {
            var divid = await MapParameters.afs();
            var filename = $"{DateTime.Now.ToString("yyyyMMddHHmmss")}.png";
            var filepath = Path.Combine(cachePrefix, $"images/{filename}");

            string html = await canvas.aaa(divid);
            var image = GenerateImage.bba(html, 640, 480, filepath);

            return image;
        }
    }
}
