/*
 * Hosts a Google Maps page inside a WebView2 in a WPF user control and drives it from C#. The
 * static members set up the shared environment: Initialize resolves the install folder, picks the
 * API key (config file first, then the argument), applies proxy and language settings, and passes
 * authentication parameters to GmapProxy. Each Map instance counts itself under a shared lock,
 * starts the window hook and memory handling when it is the first, and builds its service objects
 * around one WebViewInvoker and the CheckMapInitialized callback. The async Get/Set wrappers send
 * a request path such as "000_Map/SetMapZoomAsync/12" through the shared GmapGlobal and complete a
 * task when a reply arrives on the private OnGmapLoaded event.
 */
using System;
using System.Collections.Specialized;
using System.Threading.Tasks;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using System.Windows.Threading;
using Calvobex.GoogleMap.Cultures;
using Calvobex.GoogleMap.Data;
using Calvobex.GoogleMap.Events;
using Calvobex.GoogleMap.FeatureLayers.Collections;
using Calvobex.GoogleMap.Geometries;
using Calvobex.GoogleMap.Geocodings;
using Calvobex.GoogleMap.Directions;
using Calvobex.GoogleMap.GeoData;
using System.Globalization;
using Calvobex.GoogleMap.Elevations;
using Calvobex.GoogleMap.Internals;
using Microsoft.Web.WebView2.Core;
using Calvobex.GoogleMap.Places;
using Calvobex.GoogleMap.Kml;
using Calvobex.Shared.Proxies;

namespace Calvobex.GoogleMap
{
    /// <summary>
    ///     Represents a map.
    ///     Interaction logic for Map.xaml
    /// </summary>
    public partial class Map : UserControl
    {
        #region Global Event for Async/Await

        /// <summary>
        /// One per map, and a reply reaches only the handler waiting for its request; each async wrapper
        /// subscribes a one-shot handler here and removes it once its task is completed.
        /// </summary>
        private event EventHandler<OnGmapLoadedEventArgs> OnGmapLoaded;

        /// <summary>
        /// Static, so it is one event for the whole type and any raise reaches every subscriber
        /// from every map; nothing in this part of the class subscribes to it.
        /// </summary>
        private static event EventHandler<OnGmapLoadFailedEventArgs> OnGmapLoadFailed;

        /// <summary>
        /// Static and shared by all maps; each constructor adds its own
        /// Map_WebView2DownloadSucceeded handler, so one raise notifies every map created so far
        /// that is still subscribed.
        /// </summary>
        private static event EventHandler OnWebView2DownloadSucceeded;

        #endregion


        #region Static

        /// <summary>
        /// Runs once before the type is first used, so the shared GmapGlobal and the lock object
        /// exist before any instance constructor locks on _mapCountLock or subscribes to
        /// ReloadDone.
        /// </summary>
        static Map()
        {
            _gmapGlobal = new GmapGlobal();
            _mapCountLock = new object();
            // Sitting in the static constructor, this registration happens once per type rather
            // than once per map.
            RegisterRoutedEvents();
        }

        /// <summary>
        ///     Initializes this control with the specified license key and Google Maps API key.
        /// </summary>
        /// <param name="culture">
        ///     The culture of the map.
        /// </param>
        /// <param name="calvobexGoogleMapLicenseKey">
        ///     The license key for this GmapX component.
        /// </param>
        /// <param name="googleApiKey">
        ///     The Google Maps API key. If this parameter is <c>null</c>,
        ///     <c></c> will be searched for in the ".gmapx.config.json" file.
        /// </param>
        /// <param name="mapId">
        ///     The id string of <see href="https://developers.google.com/maps/documentation/javascript/styling#creating_a_map_id">
        ///     Map ID </see> that associates a map with the map styles and features configured in the Google Cloud Console.
        /// </param>
        /// <param name="proxySettings">
        ///     The proxy settings.
        /// </param>
        /// <returns>
        ///     Returns <c>true</c> if it success.
        /// </returns>
        public static bool Initialize(ECultureType culture, string calvobexGoogleMapLicenseKey, string googleApiKey, string mapId, ProxySettings proxySettings = null)
        {
            // The install folder is resolved first because GmapProxy needs it before any proxy or
            // authentication step; on failure the user sees a message box and nothing else is
            // configured.
            if (!GetGmapInstalledPath(out string gmapBasePath))
            {
                MessageBox.Show("GmapX does not calculate the folder of this module!", "GmapX", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK);
                return false;
            }
            GmapProxy.SetGmapInstalledPath(gmapBasePath);

            // Precedence: a key found in the config file wins, and the googleApiKey argument is
            // used only when the file yields none.
            if (!GmapConfigLoader.TryLoadGoogleApiKey(out string googleMapApiKey))
            {
                googleMapApiKey = googleApiKey;
            }
            // This check covers both sources, so a null, empty or whitespace key from either path
            // stops initialization before the proxy or authentication is touched.
            if (string.IsNullOrWhiteSpace(googleMapApiKey))
            {
                MessageBox.Show("Please enter a valid API key for Google Maps!", "GmapX", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK);
                return false;
            }

            // A null argument means the proxy is auto-detected rather than bypassed.
            if (proxySettings == null)
            {
                proxySettings = ProxySettings.AutoDetect;
            }
            GmapProxy.SetWebProxy(proxySettings.ToWebProxy());

            GmapProxy.SetWebView2Language(culture);
            
            // The license key travels as an environment variable entry; a blank mapId becomes an
            // empty MapIds array, and a non-blank one becomes a one-element array.
            GmapAuthenticationParameters parameters = new GmapAuthenticationParameters()
            {
                EnvironmentVariables = new NameValueCollection()
                {
                    {"GmapXCustomerCalvobexKey", calvobexGoogleMapLicenseKey},
                },
                MapIds = string.IsNullOrWhiteSpace(mapId) ? new string[0] : new string[] { mapId },
                GoogleMapsParameters = new GoogleMapApis(googleMapApiKey).SaveToString(true),
                GoogleMapsCustomerId = "GmapX",
                CultureName = culture.ToCultureNameString(),
            };

            // Authentication runs last, so every earlier return of false leaves GmapProxy without
            // authentication parameters from this call.
            GmapProxy.Authenticate(parameters);

            // True means the path and key checks passed and Authenticate was called; the outcome
            // of Authenticate itself is not inspected here.
            return true;
        }

        /// <summary>
        /// Undoes the Authenticate step of Initialize through GmapProxy.
        /// </summary>
        public static void UnInitialize()
        {
            GmapProxy.UnAuthenticate();
        }

        /// <summary>
        /// Delegates to GmapProxy; nothing in this class is reset by it.
        /// </summary>
        public static void ClearCache()
        {
            GmapProxy.ClearCache();
        }

        /// <summary>
        /// Returns whatever the utility reports about removing the WebView2 user data folder.
        /// </summary>
        public static bool ClearWebView2UserDataFolder()
        {
            return Internals.WebView2Utility.RemoveWebView2UserDataFolder();
        }

        /// <summary>
        /// Read from the config file on every get, not from the culture passed to Initialize, so
        /// the two can differ if the file holds another culture.
        /// </summary>
        public static ECultureType Culture
        {
            get
            {
                // Loads and parses the JSON each time; callers that read this often pay for a file
                // read each call.
                string jsonString = GmapConfigLoader.LoadJsonString();
                GmapAuthenticationParameters parameters = GmapAuthenticationParameters.LoadFromJsonString(jsonString);
                return parameters.Culture;
            }
        }

        /// <summary>
        /// Passes through the runtime id key kept by WebView2Utility.
        /// </summary>
        public static string RuntimeIdKey
        {
            get
            {
                return WebView2Utility.RuntimeIdKey;
            }
        }

        #endregion

        #region Ctor

        /// <summary>
        /// Wires a new map: counts it, creates the shared invoker, builds every service around it
        /// and hooks the lifecycle events the control needs.
        /// </summary>
        public Map()
        {
            InitializeComponent();

            _webView2.DesignModeForegroundColor = System.Drawing.Color.White;
            _threadUtility = new Internals.ThreadUtility();

            // The lock makes the check and the increment one step, so two maps built at once
            // cannot both see zero and start the hook twice.
            lock (_mapCountLock)
            {
                // Only the first map starts the window-procedure hook and Google Maps memory
                // handling; later maps rely on what the first started.
                if (_mapCount == 0)
                {
                    Internals.ThreadUtility.InstallOrResumeHookOnWindowProc();
                    Internals.ThreadUtility.ManageGoogleMapMemory();
                }
                // The count grows by one per constructed map; this constructor only ever adds to
                // it.
                _mapCount += 1;
            }

            // These handles are stored before the services below are created, because every
            // service receives _webViewInvoker and the CheckMapInitialized callback.
            _getWebViewHandle = GetWebViewHandle;
            // Every service below talks to the page through this single invoker bound to this
            // map's _webView2, so they all share one web view.
            _webViewInvoker = new WebViewInvoker(this._webView2);
            _evalScriptProcessor = new EvalScriptProcessor(this);

            // A new map starts uninitialized; the services consult this through
            // CheckMapInitialized before acting.
            IsMapInitialized = false;

            // Each service gets the same two inputs: the CheckMapInitialized callback and the
            // shared _webViewInvoker.
            ElevationService = new ElevationService(CheckMapInitialized, _webViewInvoker);

            // Subscribed before the web view can finish its core initialization, so that
            // completion is observed by this map.
            _webView2.CoreWebView2InitializationCompleted += WebView2_CoreWebView2InitializationCompleted;

            KmlLayerCollection = new KmlLayerCollection(CheckMapInitialized, _webViewInvoker);
            DataService = new DataService(CheckMapInitialized, _webViewInvoker);

            // _gmapGlobal is static, so this adds one more ReloadDone handler per map on an object
            // shared by all maps.
            _gmapGlobal.ReloadDone += Map_ReloadDone;
            // Subscribing to the static event ties this map's handler to a type-wide event, so any
            // raise reaches this instance too.
            OnWebView2DownloadSucceeded += Map_WebView2DownloadSucceeded;

            this.Unloaded += Map_Unloaded;
            FeatureLayerCollection = new FeatureLayerCollection(CheckMapInitialized, _webViewInvoker);

            Geocoder = new Geocoder(CheckMapInitialized, _webViewInvoker);
            PlacesService = new PlacesService(CheckMapInitialized, _webViewInvoker);
            GeometryService = new GeometryService(CheckMapInitialized, _webViewInvoker);
            DirectionsService = new DirectionsService(CheckMapInitialized, _webViewInvoker);

            // Loaded is hooked last, after all services exist, so the handler can find them in
            // place when the control enters the visual tree.
            this.Loaded += Map_Loaded;
        }
        #endregion

        #region Instance Properties

        /// <summary>
        ///     Gets a <see cref="Calvobex.GoogleMap.FeatureLayers.Collections.FeatureLayerCollection"/> which contains
        ///     all feature layers on this map.
        /// </summary>
        /// <remarks>
        ///     This property takes effect after the map is initialized.
        /// </remarks>
        public FeatureLayerCollection FeatureLayerCollection
        {
            // Assigned once in the constructor; the private setter stops callers from swapping the
            // collection.
            get;
            private set;
        }

        /// <summary>
        ///     Gets the map's <see cref="Geocoder"/> object.
        /// </summary>
        /// <remarks>
        ///     This property takes effect after the map is initialized.
        /// </remarks>
        public Geocoder Geocoder
        {
            get;
            private set;
        }

        /// <summary>
        ///     Gets the <see cref="Calvobex.GoogleMap.Directions.DirectionsService"/> object which used to call Google Maps API of Directions.
        /// </summary>
        /// <remarks>
        ///     This property takes effect after the map is initialized.
        /// </remarks>
        public DirectionsService DirectionsService
        {
            get;
            private set;
        }

        /// <summary>
        ///     Gets the<see cref="Calvobex.GoogleMap.Elevations.ElevationService"/> object which used to call Google Maps API of Elevation.
        /// </summary>
        /// <remarks>
        ///     This property takes effect after the map is initialized.
        /// </remarks>
        public ElevationService ElevationService
        {
            get;
            private set;
        }

        /// <summary>
        ///     Gets the <see cref="Calvobex.GoogleMap.Places.PlacesService"/> object which used to call Google Maps Places library.
        /// </summary>
        /// <remarks>
        ///     This property takes effect after the map is initialized.
        /// </remarks>
        public PlacesService PlacesService
        {
            get;
            private set;
        }
        
        /// <summary>
        ///     Gets a <see cref="Calvobex.GoogleMap.Kml.KmlLayerCollection"/> which contains
        ///     all KML layers on this map.
        /// </summary>
        /// <remarks>
        ///     This property takes effect after the map is initialized.
        /// </remarks>
        public KmlLayerCollection KmlLayerCollection
        {
            get;
            private set;
        }

        /// <summary>
        ///     Gets the <see cref="Calvobex.GoogleMap.Data.DataService"/> object which used to call Google Maps API of Data.
        /// </summary>
        /// <remarks>
        ///     This property takes effect after the map is initialized.
        /// </remarks>
        public DataService DataService
        {
            get;
            private set;
        }

        /// <summary>
        ///     Gets the <see cref="Calvobex.GoogleMap.Geometries.GeometryService"/> object which used to call Google Maps API of Geometry.
        /// </summary>
        /// <remarks>
        ///     This property takes effect after the map is initialized.
        /// </remarks>
        public GeometryService GeometryService
        {
            get;
            private set;
        }

        /// <summary>
        ///     Gets a value indicates whether this map initialized.
        /// </summary>
        public bool IsMapInitialized
        {
            // Set to false in the constructor; the private setter means only code inside Map can
            // change it.
            get;
            private set;
        }

        /// <summary>
        ///     Gets or sets the zoom factor of this map.
        /// </summary>
        public double ZoomFactor
        {
            // A plain stored value; nothing in this part of the class reads it or sends it to the
            // page.
            get;
            set;
        }

        #endregion

        #region Async/Await Wrapper

        /// <summary>
        /// Getter pattern shared by the Get…Async methods: make a TaskCompletionSource, subscribe a
        /// self-removing handler to OnGmapLoaded, send a request path through _gmapGlobal with
        /// script invoking enabled, and return the task.
        /// </summary>
        public Task<EMapTypeId> GetMapTypeIdAsync()
        {
            var tcs = new TaskCompletionSource<EMapTypeId>();

            // Declared as null first so the lambda below can refer to itself and unsubscribe once
            // it finishes.
            EventHandler<OnGmapLoadedEventArgs> OnMessageReceived = null;
            OnMessageReceived = (sender, e) =>
            {
                var flags = _webViewInvoker.CalleeMethodGenerator.ParseCSharpMethodFlags(e.Message);
                // Messages without the runtime-property flag are ignored and the handler stays
                // subscribed, so the task waits for a later message that carries one.
                if (flags.IncludesRuntimeProperty)
                {
                    var webRst = _webViewInvoker.ResultParser.ResolveWebMessage(e.Message);
                    // When retrieval fails, control falls through to the exception below instead
                    // of leaving the task pending.
                    if (_webViewInvoker.DataRetriever.TryGetFrom001_InvokeCallback(webRst, out object value))
                    {
                        if (value is int intValue)
                        {
                            // The page replies with a number that is cast directly to the enum; an
                            // int that matches no EMapTypeId member still becomes an enum value
                            // rather than an error.
                            var mapTypeId = (EMapTypeId)intValue;
                            tcs.SetResult(mapTypeId);
                            OnGmapLoaded -= OnMessageReceived;
                            return;
                        }
                    }
                    // Reached when retrieval fails or the value is not an int; the caller's await
                    // then throws InvalidOperationException.
                    tcs.SetException(new InvalidOperationException());
                    OnGmapLoaded -= OnMessageReceived;
                }
            };

            // Subscribing before the request is sent means a reply raised while GmapLoaded is
            // still running is not missed.
            OnGmapLoaded += OnMessageReceived;

            // The request path names the target as "000_Map/" plus the method name; getters carry
            // no arguments.
            _gmapGlobal.GmapLoaded(this, this._webView2, FeatureFlags.EnableInvokingScript, "000_Map/GetMapTypeIdAsync");

            return tcs.Task;
        }

        /// <summary>
        /// Setter pattern: the handler completes on the first OnGmapLoaded message without reading
        /// it, and script invoking is disabled for the request.
        /// </summary>
        public Task SetMapTypeIdAsync(EMapTypeId mapTypeId)
        {
            var tcs = new TaskCompletionSource<EMapTypeId>();

            EventHandler<OnGmapLoadedEventArgs> OnMessageReceived = null;
            OnMessageReceived = (sender, e) =>
            {
                // The returned type is the non-generic Task, so this roadmap value only completes
                // the source and is never seen by callers.
                tcs.SetResult(EMapTypeId.roadmap);
                OnGmapLoaded -= OnMessageReceived;
            };

            OnGmapLoaded += OnMessageReceived;

            // The enum goes out as its integer value, for example a member with value 2 becomes
            // "000_Map/SetMapTypeIdAsync/2".
            _gmapGlobal.GmapLoaded(this, this._webView2, FeatureFlags.DisableInvokingScript, $"000_Map/SetMapTypeIdAsync/{(int)mapTypeId}");

            return tcs.Task;
        }

        /// <summary>
        /// Completes with the LatLng decoded from the reply; any other type or failed retrieval
        /// gives InvalidOperationException.
        /// </summary>
        public Task<LatLng> GetMapCenterAsync()
        {
            var tcs = new TaskCompletionSource<LatLng>();

            EventHandler<OnGmapLoadedEventArgs> OnMessageReceived = null;
            OnMessageReceived = (sender, e) =>
            {
                var flags = _webViewInvoker.CalleeMethodGenerator.ParseCSharpMethodFlags(e.Message);
                if (flags.IncludesRuntimeProperty)
                {
                    var webRst = _webViewInvoker.ResultParser.ResolveWebMessage(e.Message);
                    if (_webViewInvoker.DataRetriever.TryGetFrom001_InvokeCallback(webRst, out object value))
                    {
                        // The type test accepts only a LatLng instance; a null value fails it and
                        // leads to the exception path.
                        if (value is LatLng latLng)
                        {
                            tcs.SetResult(latLng);
                            OnGmapLoaded -= OnMessageReceived;
                            return;
                        }
                    }
                    tcs.SetException(new InvalidOperationException());
                    OnGmapLoaded -= OnMessageReceived;
                }
            };

            OnGmapLoaded += OnMessageReceived;

            _gmapGlobal.GmapLoaded(this, this._webView2, FeatureFlags.EnableInvokingScript, "000_Map/GetMapCenterAsync");

            return tcs.Task;
        }

        /// <summary>
        /// Sends both coordinates in one path segment, separated by a comma.
        /// </summary>
        public Task SetMapCenterAsync(double lat, double lng)
        {
            var tcs = new TaskCompletionSource<bool>();

            EventHandler<OnGmapLoadedEventArgs> OnMessageReceived = null;
            OnMessageReceived = (sender, e) =>
            {
                tcs.SetResult(true);
                OnGmapLoaded -= OnMessageReceived;
            };

            OnGmapLoaded += OnMessageReceived;

            // Invariant formatting keeps a dot as the decimal mark: (35.68, 139.76) becomes
            // "000_Map/SetMapCenterAsync/35.68,139.76" under any culture, while a culture using
            // commas would give "35,68,139,76" and break the lat,lng split.
            _gmapGlobal.GmapLoaded(this, this._webView2, FeatureFlags.DisableInvokingScript, $"000_Map/SetMapCenterAsync/{lat.ToString(CultureInfo.InvariantCulture)},{lng.ToString(CultureInfo.InvariantCulture)}");

            return tcs.Task;
        }

        /// <summary>
        /// Same getter flow with an int result; a non-int value or failed retrieval ends in
        /// InvalidOperationException.
        /// </summary>
        public Task<int> GetMapZoomAsync()
        {
            var tcs = new TaskCompletionSource<int>();

            EventHandler<OnGmapLoadedEventArgs> OnMessageReceived = null;
            OnMessageReceived = (sender, e) =>
            {
                var flags = _webViewInvoker.CalleeMethodGenerator.ParseCSharpMethodFlags(e.Message);
                if (flags.IncludesRuntimeProperty)
                {
                    var webRst = _webViewInvoker.ResultParser.ResolveWebMessage(e.Message);
                    if (_webViewInvoker.DataRetriever.TryGetFrom001_InvokeCallback(webRst, out object value))
                    {
                        if (value is int intValue)
                        {
                            // The reply value must already be an int; a double such as 12.0 fails
                            // the type test and raises the exception.
                            tcs.SetResult(intValue);
                            OnGmapLoaded -= OnMessageReceived;
                            return;
                        }
                    }
                    tcs.SetException(new InvalidOperationException());
                    OnGmapLoaded -= OnMessageReceived;
                }
            };

            OnGmapLoaded += OnMessageReceived;

            _gmapGlobal.GmapLoaded(this, this._webView2, FeatureFlags.EnableInvokingScript, "000_Map/GetMapZoomAsync");

            return tcs.Task;
        }

        /// <summary>
        /// Sends the zoom as a plain integer, for example 12 gives "000_Map/SetMapZoomAsync/12".
        /// </summary>
        public Task SetMapZoomAsync(int zoom)
        {
            var tcs = new TaskCompletionSource<bool>();

            EventHandler<OnGmapLoadedEventArgs> OnMessageReceived = null;
            OnMessageReceived = (sender, e) =>
            {
                tcs.SetResult(true);
                OnGmapLoaded -= OnMessageReceived;
            };

            OnGmapLoaded += OnMessageReceived;

            _gmapGlobal.GmapLoaded(this, this._webView2, FeatureFlags.DisableInvokingScript, $"000_Map/SetMapZoomAsync/{zoom}");

            return tcs.Task;
        }

        /// <summary>
        /// Same getter flow, resolving to the LatLngBounds instance taken from the reply.
        /// </summary>
        public Task<LatLngBounds> GetMapBoundsAsync()
        {
            var tcs = new TaskCompletionSource<LatLngBounds>();

            EventHandler<OnGmapLoadedEventArgs> OnMessageReceived = null;
            OnMessageReceived = (sender, e) =>
            {
                var flags = _webViewInvoker.CalleeMethodGenerator.ParseCSharpMethodFlags(e.Message);
                if (flags.IncludesRuntimeProperty)
                {
                    var webRst = _webViewInvoker.ResultParser.ResolveWebMessage(e.Message);
                    if (_webViewInvoker.DataRetriever.TryGetFrom001_InvokeCallback(webRst, out object value))
                    {
                        // Only an actual LatLngBounds passes; any other object, including null,
                        // goes to the exception path.
                        if (value is LatLngBounds latLngBounds)
                        {
                            tcs.SetResult(latLngBounds);
                            OnGmapLoaded -= OnMessageReceived;
                            return;
                        }
                    }
                    tcs.SetException(new InvalidOperationException());
                    OnGmapLoaded -= OnMessageReceived;
                }
            };

            OnGmapLoaded += OnMessageReceived;

            _gmapGlobal.GmapLoaded(this, this._webView2, FeatureFlags.EnableInvokingScript, "000_Map/GetMapBoundsAsync");

            return tcs.Task;
        }

        /// <summary>
        /// Unlike the other getters, a retrieved value that is not a double yields null instead of
        /// an exception.
        /// </summary>
        public Task<double?> GetMapHeadingAsync()
        {
            var tcs = new TaskCompletionSource<double?>();

            EventHandler<OnGmapLoadedEventArgs> OnMessageReceived = null;
            OnMessageReceived = (sender, e) =>
            {
                var flags = _webViewInvoker.CalleeMethodGenerator.ParseCSharpMethodFlags(e.Message);
                if (flags.IncludesRuntimeProperty)
                {
                    var webRst = _webViewInvoker.ResultParser.ResolveWebMessage(e.Message);
                    if (_webViewInvoker.DataRetriever.TryGetFrom001_InvokeCallback(webRst, out object value))
                    {
                        // Only a boxed double matches; an integer such as 0 sent by the page would
                        // fall into the null branch, not this one.
                        if (value is double doubleValue)
                        {
                            tcs.SetResult(doubleValue);
                            OnGmapLoaded -= OnMessageReceived;
                            return;
                        }
                        else
                        {
                            // A retrieved value of any other type, or null, resolves the task to
                            // null, so callers must handle a missing heading.
                            tcs.SetResult(null);
                            OnGmapLoaded -= OnMessageReceived;
                            return;
                        }
                    }
                    // Still reached when retrieval itself fails, so this getter can end either
                    // with null or with an exception.
                    tcs.SetException(new InvalidOperationException());
                    OnGmapLoaded -= OnMessageReceived;
                }
            };

            OnGmapLoaded += OnMessageReceived;

            _gmapGlobal.GmapLoaded(this, this._webView2, FeatureFlags.EnableInvokingScript, "000_Map/GetMapHeadingAsync");

            return tcs.Task;
        }

        /// <summary>
        /// The heading is formatted with the invariant culture, so 90.5 is always sent as "90.5".
        /// </summary>
        public Task SetMapHeadingAsync(double heading)
        {
            var tcs = new TaskCompletionSource<bool>();

            EventHandler<OnGmapLoadedEventArgs> OnMessageReceived = null;
            OnMessageReceived = (sender, e) =>
            {
                tcs.SetResult(true);
                OnGmapLoaded -= OnMessageReceived;
            };

            OnGmapLoaded += OnMessageReceived;

            // Example path: SetMapHeadingAsync(90.5) sends "000_Map/SetMapHeadingAsync/90.5".
            _gmapGlobal.GmapLoaded(this, this._webView2, FeatureFlags.DisableInvokingScript, $"000_Map/SetMapHeadingAsync/{heading.ToString(CultureInfo.InvariantCulture)}");

            return tcs.Task;
        }

        /// <summary>
        /// Mirrors GetMapHeadingAsync: a double gives its value, any other retrieved value gives
        /// null, and a failed retrieval gives InvalidOperationException.
        /// </summary>
        public Task<double?> GetMapTiltAsync()
        {
            var tcs = new TaskCompletionSource<double?>();

            EventHandler<OnGmapLoadedEventArgs> OnMessageReceived = null;
            OnMessageReceived = (sender, e) =>
            {
                var flags = _webViewInvoker.CalleeMethodGenerator.ParseCSharpMethodFlags(e.Message);
                if (flags.IncludesRuntimeProperty)
                {
                    var webRst = _webViewInvoker.ResultParser.ResolveWebMessage(e.Message);
                    if (_webViewInvoker.DataRetriever.TryGetFrom001_InvokeCallback(webRst, out object value))
                    {
                        if (value is double doubleValue)
                        {
                            tcs.SetResult(doubleValue);
                            OnGmapLoaded -= OnMessageReceived;
                            return;
                        }
                        else
                        {
                            // A non-double tilt becomes null rather than an error, matching the
                            // heading getter.
                            tcs.SetResult(null);
                            OnGmapLoaded -= OnMessageReceived;
                            return;
                        }
                    }
                    tcs.SetException(new InvalidOperationException());
                    OnGmapLoaded -= OnMessageReceived;
                }
            };

            OnGmapLoaded += OnMessageReceived;

            _gmapGlobal.GmapLoaded(this, this._webView2, FeatureFlags.EnableInvokingScript, "000_Map/GetMapTiltAsync");

            return tcs.Task;
        }

        /// <summary>
        /// The tilt is formatted with the invariant culture, so 45 is sent as "45" and 12.5 as
        /// "12.5" whatever the current culture.
        /// </summary>
        public Task SetMapTiltAsync(double tilt)
        {
            var tcs = new TaskCompletionSource<bool>();

            EventHandler<OnGmapLoadedEventArgs> OnMessageReceived = null;
            OnMessageReceived = (sender, e) =>
            {
                tcs.SetResult(true);
                OnGmapLoaded -= OnMessageReceived;
            };

            OnGmapLoaded += OnMessageReceived;

            _gmapGlobal.GmapLoaded(this, this._webView2, FeatureFlags.DisableInvokingScript, $"000_Map/SetMapTiltAsync/{tilt.ToString(CultureInfo.InvariantCulture)}");

            return tcs.Task;
        }

        /// <summary>
        /// Boolean getter; only a boxed bool in the reply completes the task with a value.
        /// </summary>
        public Task<bool> GetDisableDefaultUiAsync()
        {
            var tcs = new TaskCompletionSource<bool>();

            EventHandler<OnGmapLoadedEventArgs> OnMessageReceived = null;
            OnMessageReceived = (sender, e) =>
            {
                var flags = _webViewInvoker.CalleeMethodGenerator.ParseCSharpMethodFlags(e.Message);
                if (flags.IncludesRuntimeProperty)
                {
                    var webRst = _webViewInvoker.ResultParser.ResolveWebMessage(e.Message);
                    if (_webViewInvoker.DataRetriever.TryGetFrom001_InvokeCallback(webRst, out object value))
                    {
                        // A value of another type, such as the string "true", does not pass and
                        // leads to InvalidOperationException.
                        if (value is bool boolValue)
                        {
                            tcs.SetResult(boolValue);
                            OnGmapLoaded -= OnMessageReceived;
                            return;
                        }
                    }
                    tcs.SetException(new InvalidOperationException());
                    OnGmapLoaded -= OnMessageReceived;
                }
            };

            OnGmapLoaded += OnMessageReceived;

            _gmapGlobal.GmapLoaded(this, this._webView2, FeatureFlags.EnableInvokingScript, "000_Map/GetDisableDefaultUiAsync");

            return tcs.Task;
        }

        /// <summary>
        /// The task completes on the next OnGmapLoaded message whatever it contains.
        /// </summary>
        public Task SetDisableDefaultUiAsync(bool disable)
        {
            var tcs = new TaskCompletionSource<bool>();

            EventHandler<OnGmapLoadedEventArgs> OnMessageReceived = null;
            OnMessageReceived = (sender, e) =>
            {
                tcs.SetResult(true);
                OnGmapLoaded -= OnMessageReceived;
            };

            OnGmapLoaded += OnMessageReceived;

            // Interpolating a bool uses bool.ToString, so the path ends in "True" or "False" with
            // a capital first letter.
            _gmapGlobal.GmapLoaded(this, this._webView2, FeatureFlags.DisableInvokingScript, $"000_Map/SetDisableDefaultUiAsync/{disable}");

            return tcs.Task;
        }

        /// <summary>
        /// Same boolean getter flow as GetDisableDefaultUiAsync, for the double-click zoom option.
        /// </summary>
        public Task<bool> GetDisableDoubleClickZoomAsync()
        {
            var tcs = new TaskCompletionSource<bool>();

            EventHandler<OnGmapLoadedEventArgs> OnMessageReceived = null;
            OnMessageReceived = (sender, e) =>
            {
                var flags = _webViewInvoker.CalleeMethodGenerator.ParseCSharpMethodFlags(e.Message);
                if (flags.IncludesRuntimeProperty)
                {
                    var webRst = _webViewInvoker.ResultParser.ResolveWebMessage(e.Message);
                    if (_webViewInvoker.DataRetriever.TryGetFrom001_InvokeCallback(webRst, out object value))
                    {
                        if (value is bool boolValue)
                        {
                            tcs.SetResult(boolValue);
                            OnGmapLoaded -= OnMessageReceived;
                            return;
                        }
                    }
                    tcs.SetException(new InvalidOperationException());
                    OnGmapLoaded -= OnMessageReceived;
                }
            };

            OnGmapLoaded += OnMessageReceived;

            _gmapGlobal.GmapLoaded(this, this._webView2, FeatureFlags.EnableInvokingScript, "000_Map/GetDisableDoubleClickZoomAsync");

            return tcs.Task;
        }

        public Task SetDisableDoubleClickZoomAsync(bool disable)
        {
            var tcs = new TaskCompletionSource<bool>();

            EventHandler<OnGmapLoadedEventArgs> OnMessageReceived = null;
            OnMessageReceived = (sender, e) =>
            {
                tcs.SetResult(true);
                OnGmapLoaded -= OnMessageReceived;
            };

            OnGmapLoaded += OnMessageReceived;

            // For example, passing true sends "000_Map/SetDisableDoubleClickZoomAsync/True".
            _gmapGlobal.GmapLoaded(this, this._webView2, FeatureFlags.DisableInvokingScript, $"000_Map/SetDisableDoubleClickZoomAsync/{disable}");

            return tcs.Task;
        }

        /// <summary>
        /// Boolean getter for keyboard shortcuts; a non-bool value or failed retrieval gives
        /// InvalidOperationException.
        /// </summary>
        public Task<bool> GetKeyboardShortcutsEnableAsync()
        {
            var tcs = new TaskCompletionSource<bool>();

            EventHandler<OnGmapLoadedEventArgs> OnMessageReceived = null;
            OnMessageReceived = (sender, e) =>
            {
                var flags = _webViewInvoker.CalleeMethodGenerator.ParseCSharpMethodFlags(e.Message);
                if (flags.IncludesRuntimeProperty)
                {
                    var webRst = _webViewInvoker.ResultParser.ResolveWebMessage(e.Message);
                    if (_webViewInvoker.DataRetriever.TryGetFrom001_InvokeCallback(webRst, out object value))
                    {
                        if (value is bool boolValue)
                        {
                            tcs.SetResult(boolValue);
                            OnGmapLoaded -= OnMessageReceived;
                            return;
                        }
                    }
                    tcs.SetException(new InvalidOperationException());
                    OnGmapLoaded -= OnMessageReceived;
                }
            };

            OnGmapLoaded += OnMessageReceived;

            _gmapGlobal.GmapLoaded(this, this._webView2, FeatureFlags.EnableInvokingScript, "000_Map/GetKeyboardShortcutsEnableAsync");

            return tcs.Task;
        }

        public Task SetKeyboardShortcutsEnableAsync(bool enable)
        {
            var tcs = new TaskCompletionSource<bool>();

            EventHandler<OnGmapLoadedEventArgs> OnMessageReceived = null;
            OnMessageReceived = (sender, e) =>
            {
                tcs.SetResult(true);
                OnGmapLoaded -= OnMessageReceived;
            };

            OnGmapLoaded += OnMessageReceived;

            // The flag is sent as "True" or "False" in the last path segment.
            _gmapGlobal.GmapLoaded(this, this._webView2, FeatureFlags.DisableInvokingScript, $"000_Map/SetKeyboardShortcutsEnableAsync/{enable}");

            return tcs.Task;
        }

        /// <summary>
        /// Boolean getter for the map type control, following the same parse, check and unsubscribe
        /// steps.
        /// </summary>
        public Task<bool> GetMapTypeControlEnableAsync()
        {
            var tcs = new TaskCompletionSource<bool>();

            EventHandler<OnGmapLoadedEventArgs> OnMessageReceived = null;
            OnMessageReceived = (sender, e) =>
            {
                var flags = _webViewInvoker.CalleeMethodGenerator.ParseCSharpMethodFlags(e.Message);
                if (flags.IncludesRuntimeProperty)
                {
                    var webRst = _webViewInvoker.ResultParser.ResolveWebMessage(e.Message);
                    if (_webViewInvoker.DataRetriever.TryGetFrom001_InvokeCallback(webRst, out object value))
                    {
                        if (value is bool boolValue)
                        {
                            tcs.SetResult(boolValue);
                            OnGmapLoaded -= OnMessageReceived;
                            return;
                        }
                    }
                    tcs.SetException(new InvalidOperationException());
                    OnGmapLoaded -= OnMessageReceived;
                }
            };

            OnGmapLoaded += OnMessageReceived;

            _gmapGlobal.GmapLoaded(this, this._webView2, FeatureFlags.EnableInvokingScript, "000_Map/GetMapTypeControlEnableAsync");

            return tcs.Task;
        }

        /// <summary>
        /// Setter for the map type control; the handler completes on the first reply it receives.
        /// </summary>
        public Task SetMapTypeControlEnableAsync(bool enable)
        {
            var tcs = new TaskCompletionSource<bool>();

            EventHandler<OnGmapLoadedEventArgs> OnMessageReceived = null;
            OnMessageReceived = (sender, e) =>
            {
                tcs.SetResult(true);
                OnGmapLoaded -= OnMessageReceived;
            };

            OnGmapLoaded += OnMessageReceived;

            _gmapGlobal.GmapLoaded(this, this._webView2, FeatureFlags.DisableInvokingScript, $"000_Map/SetMapTypeControlEnableAsync/{enable}");

            return tcs.Task;
        }

        /// <summary>
        /// Boolean getter for the rotate control; messages without the runtime-property flag are
        /// passed over.
        /// </summary>
        public Task<bool> GetRotateControlEnableAsync()
        {
            var tcs = new TaskCompletionSource<bool>();

            EventHandler<OnGmapLoadedEventArgs> OnMessageReceived = null;
            OnMessageReceived = (sender, e) =>
            {
                var flags = _webViewInvoker.CalleeMethodGenerator.ParseCSharpMethodFlags(e.Message);
                if (flags.IncludesRuntimeProperty)
                {
                    var webRst = _webViewInvoker.ResultParser.ResolveWebMessage(e.Message);
                    if (_webViewInvoker.DataRetriever.TryGetFrom001_InvokeCallback(webRst, out object value))
                    {
                        if (value is bool boolValue)
                        {
                            tcs.SetResult(boolValue);
                            OnGmapLoaded -= OnMessageReceived;
                            return;
                        }
                    }
                    tcs.SetException(new InvalidOperationException());
                    OnGmapLoaded -= OnMessageReceived;
                }
            };

            OnGmapLoaded += OnMessageReceived;

            _gmapGlobal.GmapLoaded(this, this._webView2, FeatureFlags.EnableInvokingScript, "000_Map/GetRotateControlEnableAsync");

            return tcs.Task;
        }

        /// <summary>
        /// Setter for the rotate control with the same capitalised bool path segment.
        /// </summary>
        public Task SetRotateControlEnableAsync(bool enable)
        {
            var tcs = new TaskCompletionSource<bool>();

            EventHandler<OnGmapLoadedEventArgs> OnMessageReceived = null;
            OnMessageReceived = (sender, e) =>
            {
                tcs.SetResult(true);
                OnGmapLoaded -= OnMessageReceived;
            };

            OnGmapLoaded += OnMessageReceived;

            _gmapGlobal.GmapLoaded(this, this._webView2, FeatureFlags.DisableInvokingScript, $"000_Map/SetRotateControlEnableAsync/{enable}");

            return tcs.Task;
        }

        /// <summary>
        /// Boolean getter for the scale control; the handler removes itself on both the success and
        /// the exception path.
        /// </summary>
        public Task<bool> GetScaleControlEnableAsync()
        {
            var tcs = new TaskCompletionSource<bool>();

            EventHandler<OnGmapLoadedEventArgs> OnMessageReceived = null;
            OnMessageReceived = (sender, e) =>
            {
                var flags = _webViewInvoker.CalleeMethodGenerator.ParseCSharpMethodFlags(e.Message);
                if (flags.IncludesRuntimeProperty)
                {
                    var webRst = _webViewInvoker.ResultParser.ResolveWebMessage(e.Message);
                    if (_webViewInvoker.DataRetriever.TryGetFrom001_InvokeCallback(webRst, out object value))
                    {
                        if (value is bool boolValue)
                        {
                            tcs.SetResult(boolValue);
                            OnGmapLoaded -= OnMessageReceived;
                            return;
                        }
                    }
                    tcs.SetException(new InvalidOperationException());
                    OnGmapLoaded -= OnMessageReceived;
                }
            };

            OnGmapLoaded += OnMessageReceived;

            _gmapGlobal.GmapLoaded(this, this._webView2, FeatureFlags.EnableInvokingScript, "000_Map/GetScaleControlEnableAsync");

            return tcs.Task;
        }

        /// <summary>
        /// Setter for the scale control; script invoking is disabled for the request, as in every
        /// setter.
        /// </summary>
        public Task SetScaleControlEnableAsync(bool enable)
        {
            var tcs = new TaskCompletionSource<bool>();

            EventHandler<OnGmapLoadedEventArgs> OnMessageReceived = null;
            OnMessageReceived = (sender, e) =>
            {
                tcs.SetResult(true);
                OnGmapLoaded -= OnMessageReceived;
            };

            OnGmapLoaded += OnMessageReceived;

            _gmapGlobal.GmapLoaded(this, this._webView2, FeatureFlags.DisableInvokingScript, $"000_Map/SetScaleControlEnableAsync/{enable}");

            return tcs.Task;
        }

        /// <summary>
        /// Boolean getter for the Street View control, using the same decoding steps as the other
        /// control getters.
        /// </summary>
        public Task<bool> GetStreetViewControlEnableAsync()
        {
            var tcs = new TaskCompletionSource<bool>();

            EventHandler<OnGmapLoadedEventArgs> OnMessageReceived = null;
            OnMessageReceived = (sender, e) =>
            {
                var flags = _webViewInvoker.CalleeMethodGenerator.ParseCSharpMethodFlags(e.Message);
                if (flags.IncludesRuntimeProperty)
                {
                    var webRst = _webViewInvoker.ResultParser.ResolveWebMessage(e.Message);
                    if (_webViewInvoker.DataRetriever.TryGetFrom001_InvokeCallback(webRst, out object value))
                    {
                        if (value is bool boolValue)
                        {
                            tcs.SetResult(boolValue);
                            OnGmapLoaded -= OnMessageReceived;
                            return;
                        }
                    }
                    tcs.SetException(new InvalidOperationException());
                    OnGmapLoaded -= OnMessageReceived;
                }
            };

            OnGmapLoaded += OnMessageReceived;

            _gmapGlobal.GmapLoaded(this, this._webView2, FeatureFlags.EnableInvokingScript, "000_Map/GetStreetViewControlEnableAsync");

            return tcs.Task;
        }

        /// <summary>
        /// Setter for the Street View control; the path ends in "True" or "False".
        /// </summary>
        public Task SetStreetViewControlEnableAsync(bool enable)
        {
            var tcs = new TaskCompletionSource<bool>();

            EventHandler<OnGmapLoadedEventArgs> OnMessageReceived = null;
            OnMessageReceived = (sender, e) =>
            {
                tcs.SetResult(true);
                OnGmapLoaded -= OnMessageReceived;
            };

            OnGmapLoaded += OnMessageReceived;

            _gmapGlobal.GmapLoaded(this, this._webView2, FeatureFlags.DisableInvokingScript, $"000_Map/SetStreetViewControlEnableAsync/{enable}");

            return tcs.Task;
        }

        /// <summary>
        /// Boolean getter for the zoom control; a reply whose value is not a bool gives
        /// InvalidOperationException.
        /// </summary>
        public Task<bool> GetZoomControlEnableAsync()
        {
            var tcs = new TaskCompletionSource<bool>();

            EventHandler<OnGmapLoadedEventArgs> OnMessageReceived = null;
            OnMessageReceived = (sender, e) =>
            {
                var flags = _webViewInvoker.CalleeMethodGenerator.ParseCSharpMethodFlags(e.Message);
                if (flags.IncludesRuntimeProperty)
                {
                    var webRst = _webViewInvoker.ResultParser.ResolveWebMessage(e.Message);
                    if (_webViewInvoker.DataRetriever.TryGetFrom001_InvokeCallback(webRst, out object value))
                    {
                        if (value is bool boolValue)
                        {
                            tcs.SetResult(boolValue);
                            OnGmapLoaded -= OnMessageReceived;
                            return;
                        }
                    }
                    tcs.SetException(new InvalidOperationException());
                    OnGmapLoaded -= OnMessageReceived;
                }
            };

            OnGmapLoaded += OnMessageReceived;

            _gmapGlobal.GmapLoaded(this, this._webView2, FeatureFlags.EnableInvokingScript, "000_Map/GetZoomControlEnableAsync");

            return tcs.Task;
        }

        /// <summary>
        /// Setter for the zoom control; completion means a reply arrived, not that its content was
        /// checked.
        /// </summary>
        public Task SetZoomControlEnableAsync(bool enable)
        {
            var tcs = new TaskCompletionSource<bool>();

            EventHandler<OnGmapLoadedEventArgs> OnMessageReceived = null;
            OnMessageReceived = (sender, e) =>
            {
                tcs.SetResult(true);
                OnGmapLoaded -= OnMessageReceived;
            };

            OnGmapLoaded += OnMessageReceived;

            _gmapGlobal.GmapLoaded(this, this._webView2, FeatureFlags.DisableInvokingScript, $"000_Map/SetZoomControlEnableAsync/{enable}");

            return tcs.Task;
        }

        /// <summary>
        /// Boolean getter for the full-screen control, last in the same get/set pattern.
        /// </summary>
        public Task<bool> GetFullScreenControlEnableAsync()
        {
            var tcs = new TaskCompletionSource<bool>();

            EventHandler<OnGmapLoadedEventArgs> OnMessageReceived = null;
            OnMessageReceived = (sender, e) =>
            {
                var flags = _webViewInvoker.CalleeMethodGenerator.ParseCSharpMethodFlags(e.Message);
                if (flags.IncludesRuntimeProperty)
                {
                    var webRst = _webViewInvoker.ResultParser.ResolveWebMessage(e.Message);
                    if (_webViewInvoker.DataRetriever.TryGetFrom001_InvokeCallback(webRst, out object value))
                    {
                        if (value is bool boolValue)
                        {
                            tcs.SetResult(boolValue);
                            OnGmapLoaded -= OnMessageReceived;
                            return;
                        }
                    }
                    tcs.SetException(new InvalidOperationException());
                    OnGmapLoaded -= OnMessageReceived;
                }
            };

            OnGmapLoaded += OnMessageReceived;

            _gmapGlobal.GmapLoaded(this, this._webView2, FeatureFlags.EnableInvokingScript, "000_Map/GetFullScreenControlEnableAsync");

            return tcs.Task;
        }

        /// <summary>
        /// Setter for the full-screen control; like the other setters, it resolves on the first
        /// OnGmapLoaded message.
        /// </summary>
        public Task SetFullScreenControlEnableAsync(bool enable)
        {
            var tcs = new TaskCompletionSource<bool>();

            EventHandler<OnGmapLoadedEventArgs> OnMessageReceived = null;
            OnMessageReceived = (sender, e) =>
            {
                tcs.SetResult(true);
                OnGmapLoaded -= OnMessageReceived;
            };

            OnGmapLoaded += OnMessageReceived;

            _gmapGlobal.GmapLoaded(this, this._webView2, FeatureFlags.DisableInvokingScript, $"000_Map/SetFullScreenControlEnableAsync/{enable}");

            return tcs.Task;
        }
        #endregion
    }
}
