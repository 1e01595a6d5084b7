namespace Calvobex.GoogleMap
{
    using AutoComplete;
    using DataLayers;
    using Directions;
    using DisplaySettings;
    using Elevation;
    using Events;
    using FeatureLayers.Collections;
    using Geocoding;
    using Geometry;
    using Calvobex.GoogleMap.GeoData;
    using Kml;
    using Languages;
    using Math;
    using Microsoft.Web.WebView2.Core;
    using Microsoft.Web.WebView2.WinForms;
    using Newtonsoft.Json;
    using Places;
    using System;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.Diagnostics;
    using System.Threading;
    using System.Windows.Forms;

    /// <summary>
    /// Represents a Map control.
    /// </summary>
    public partial class Map : UserControl, IMapControl
    {
        /// <summary>
        /// The constants for the default width and height.
        /// </summary>
        const int DefaultWidth = 120, DefaultHeight = 80;

        /// <summary>
        /// Shared utilities for all <see cref="Map"/> instances.
        /// </summary>
        internal static MapUtilities MapUtilities;

        /// <summary>
        /// References the core WebView2 display environment.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        static CoreWebView2Environment webView2Environment = null;

        /// <summary>
        /// Event that is raised when the map is initialized.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        EventHandler<MapInitializedEventArgs> MapInitialized2 = null;
        /// <summary>
        /// Event that is raised when the map is idle.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        EventHandler<MapIdleEventArgs> MapIdle2;
        /// <summary>
        /// Event that is called when the center of the map has changed.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        EventHandler<MapCenterChangedEventArgs> CenterChanged = null;
        /// <summary>
        /// Event that is called when the zoom of the map has changed.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        EventHandler<MapZoomChangedEventArgs> ZoomChanged;
        /// <summary>
        /// Event that is called when the bounds of the map have changed.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        EventHandler<MapBoundsChangedEventArgs> mapBoundsChangedHandler;
        /// <summary>
        /// Handlers for mouse move events on the map.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        EventHandler<MapMouseEventArgs> MouseMove;
        /// <summary>
        /// Handlers for mouse down events on the map.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        EventHandler<MapMouseEventArgs> MouseDown;
        /// <summary>
        /// Handlers for mouse up events on the map.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        EventHandler<MapMouseEventArgs> MouseUp;
        /// <summary>
        /// Handlers for mouse click events on the map.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        EventHandler<MapMouseClickEventArgs> mapMouseClickHandler;
        /// <summary>
        /// Handlers for mouse double click events on the map.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        EventHandler<MapMouseEventArgs> mapMouseDoubleClickHandler;
        /// <summary>
        /// Handlers for the disposal of the <see cref="Map"/>.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        EventHandler mapDisposedHandler;

        /// <summary>
        /// The action handler of the <see cref="Map"/>.
        /// </summary>
        readonly ActionHandler actionHandler;

        /// <summary>
        /// The renderer of the <see cref="Map"/>.
        /// </summary>
        readonly StartOverAction renderer;

        /// <summary>
        /// The shared view configuration.
        /// </summary>
        static readonly ViewSettingsAdapter configuration;

        /// <summary>
        /// The cache prefix.
        /// </summary>
        static readonly string cachePrefix;

        /// <summary>
        /// The API key.
        /// </summary>
        readonly string apiKey;

        /// <summary>
        /// The client id.
        /// </summary>
        string clientId;

        /// <summary>
        /// The channel name.
        /// </summary>
        string channelName;

        /// <summary>
        /// The canvas of the <see cref="Map"/>.
        /// </summary>
        readonly MapServiceBase canvas;

        /// <summary>
        /// The callback of the hosted web page.
        /// </summary>
        readonly WebpageCallback pageCallback;

        /// <summary>
        /// The bridge between the <see cref="Map"/> and its events.
        /// </summary>
        readonly MapEventBridge bridge;

        /// <summary>
        /// Routes events of the <see cref="Map"/>.
        /// </summary>
        readonly MathClient eventRouter;

        /// <summary>
        /// The geocoding client.
        /// </summary>
        readonly GeocodingClient geocodingClient;

        /// <summary>
        /// The directions client.
        /// </summary>
        readonly DirectionsClient directionsClient;

        /// <summary>
        /// The data layer client.
        /// </summary>
        readonly DataLayerClient dataLayerClient;

        /// <summary>
        /// The data layer store.
        /// </summary>
        readonly DataLayerStore dataLayerStore;

        /// <summary>
        /// The command queue.
        /// </summary>
        readonly ElevationClient commandQueue;

        /// <summary>
        /// The script bridge.
        /// </summary>
        readonly ViewBridge jsBridge;

        /// <summary>
        /// The geometry client.
        /// </summary>
        readonly GeometryClient geometryClient;

        /// <summary>
        /// The error reporter.
        /// </summary>
        readonly PlacesClient errorReporter;

        /// <summary>
        /// The initial zoom level for the map.
        /// </summary>
        int initialZoom;

        /// <summary>
        /// The type of <see cref="Map"/>.
        /// </summary>
        MapTypeIdOption mapTypeId;

        /// <summary>
        /// The initial heading for the <see cref="Map"/>.
        /// </summary>
        int initialHeading;

        /// <summary>
        /// The center of the <see cref="Map"/>.
        /// </summary>
        readonly LatLng centerPoint;

        /// <summary>
        /// Whether or not the <see cref="Map"/> is ready.
        /// </summary>
        bool isReady;

        /// <summary>
        /// Whether or not double click zoom is enabled.
        /// </summary>
        bool doubleClickZoomEnabled;

        /// <summary>
        /// Defines whether or not the map can be dragged.
        /// </summary>
        bool draggable;

        /// <summary>
        /// Whether or not the map is being dragged.
        /// </summary>
        bool isDragging;

        /// <summary>
        /// Whether or not auto pan is enabled.
        /// </summary>
        bool isAutoPanEnabled;

        /// <summary>
        /// Whether or not relaying is enabled.
        /// </summary>
        bool isRelayEnabled;

        /// <summary>
        /// Whether or not double click zoom is used.
        /// </summary>
        bool isDoubleClickZoom;

        /// <summary>
        /// Whether or not the map type control is shown.
        /// </summary>
        bool isMapTypeControl;

        /// <summary>
        /// Whether or not the scale control is enabled.
        /// </summary>
        bool isScaleControlEnabled;

        /// <summary>
        /// Whether or not the scroll wheel is enabled.
        /// </summary>
        bool isScrollWheelEnabled;

        /// <summary>
        /// Whether or not the bicycle layer is enabled.
        /// </summary>
        bool isBicycleEnabled;

        /// <summary>
        /// Whether or not the transit layer is enabled.
        /// </summary>
        bool isTransitEnabled;

        /// <summary>
        /// Whether or not the full screen control is enabled.
        /// </summary>
        bool isFullScreenControlEnabled;

        /// <summary>
        /// The last error.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        string lastError;

        /// <summary>
        /// Whether or not the <see cref="Map"/> is still loading.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        bool isLoading;

        /// <summary>
        /// The <see cref="FeatureLayerCollection"/> belonging to the <see cref="Map"/>
        /// instance.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        FeatureLayerCollection featureLayerCollection;

        /// <summary>
        /// The <see cref="KmlLayerCollection"/> belonging to the <see cref="Map"/>
        /// instance.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        KmlLayerCollection kmlLayerCollection;

        /// <summary>
        /// References the <see cref="IMathService"/> associated with the <see cref="Map"/> instance.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        MathService mathService;

        /// <summary>
        /// References the <see cref="GeocodingService"/> to be used.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        GeocodingService geocodingService;

        /// <summary>
        /// The <see cref="IDirectionsService"/> for the <see cref="Map"/> instance.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        DirectionsService directionsService;

        /// <summary>
        /// The <see cref="IElevationService"/> for the <see cref="Map"/> instance.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        ElevationService elevationService;

        /// <summary>
        /// The <see cref="IGeometryService"/> of this <see cref="Map"/> implementation.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        GeometryService geometryService;

        /// <summary>
        /// The <see cref="IPlacesService"/> of this <see cref="Map"/> implementation.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        PlacesService placesService;

        /// <summary>
        /// The <see cref="IAutoCompleteService"/> of this <see cref="Map"/> implementation.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        AutoCompleteService autoCompleteService;

        /// <summary>
        /// The <see cref="IDataLayerService"/> of this <see cref="Map"/> implementation.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        DataLayerService dataLayerService;

        /// <summary>
        /// Defines whether or not the <see cref="Map"/> has been initialized.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        bool isMapInitialized;

        /// <summary>
        /// The <see cref="LanguageOption"/> for the context of the <see cref="Map"/> instance.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        LanguageOption languageOption;

        /// <summary>
        /// The components of the control.
        /// </summary>
        IContainer components;

        /// <summary>
        /// The layout panel of the control.
        /// </summary>
        TableLayoutPanel layoutPanel;

        /// <summary>
        /// The hosted panel of the control.
        /// </summary>
        InfoPanel hostControl;

        /// <summary>
        /// The web view that displays the map.
        /// </summary>
        WebView2 webView;

        #region Event declarations
        /// <summary>
        /// Event that is raised when the map is initialized.
        /// </summary>
        public event EventHandler<MapInitializedEventArgs> MapInitialized
        {
            // Adding works without a lock. Each pass reads the current invocation list, builds a
            // new combined list, and tries to publish it with a compare-and-exchange, retrying
            // until no other subscriber raced in between.
            add
            {
                // Each subscription gets its own locals, so concurrent callers share nothing
                // except the backing field.
                EventHandler<MapInitializedEventArgs> originalValue, newValue, cmp;
                // This is only an initial guess at the current list. Inside the loop, each failed
                // exchange hands back the value actually found in the field, so the field is not
                // read again.
                originalValue = MapInitialized2;
                do
                {
                    // The snapshot being compared against. The exchange succeeds only while the
                    // field still equals this value, so it must be taken before the new list is
                    // built from it.
                    cmp = originalValue;
                    // Delegate.Combine never changes the list in place; it returns a new delegate.
                    // This is why a failed exchange can simply be retried from the latest value.
                    // Adding a null handler yields the old list unchanged, and adding to an empty
                    // (null) field yields the handler itself. The cast is needed because Combine
                    // is typed as Delegate.
                    newValue = (EventHandler<MapInitializedEventArgs>)Delegate.Combine(
                        cmp, value);
                    // The exchange stores the new list only if the field still holds the list this
                    // pass started from. If another thread added or removed a handler in the
                    // meantime, the exchange returns that newer list and the loop runs again
                    // against it. A handler added concurrently is therefore never lost by being
                    // overwritten.
                    originalValue = Interlocked.CompareExchange(
                        ref MapInitialized2, newValue, cmp);
                } while (originalValue != cmp);
            }
            // Removing uses the same retry loop as adding, so removals and additions from
            // different threads cannot undo each other.
            remove
            {
                EventHandler<MapInitializedEventArgs> originalValue, newValue, cmp;
                originalValue = MapInitialized2;
                do
                {
                    cmp = originalValue;
                    // Delegate.Remove takes out the last occurrence of the handler, so one removal
                    // undoes only one of several identical subscriptions. Removing a handler that
                    // is not subscribed leaves the list as it was. Removing the only handler
                    // yields null, which returns the field to its empty state.
                    newValue = (EventHandler<MapInitializedEventArgs>)Delegate.Remove(
                        cmp, value);
                    // As with adding, a changed field makes the exchange fail, and the removal is
                    // recomputed against the list another thread just published.
                    originalValue = Interlocked.CompareExchange(
                        ref MapInitialized2, newValue, cmp);
                } while (originalValue != cmp);
            }
        }
        /// <summary>
        /// Event that is raised when the map is idle.
        /// </summary>
        public event EventHandler<MapIdleEventArgs> MapIdle
        {
            // Same lock-free add as MapInitialized, applied to the MapIdle2 backing field.
            add
            {
                EventHandler<MapIdleEventArgs> originalValue, newValue, cmp;
                originalValue = MapIdle2;
                do
                {
                    cmp = originalValue;
                    // Combine returns a new list each time. Subscribing the same handler twice
                    // makes it run twice per raise.
                    newValue = (EventHandler<MapIdleEventArgs>)Delegate.Combine(
                        cmp, value);
                    // Retries if another thread changed MapIdle2 after it was read.
                    originalValue = Interlocked.CompareExchange(
                        ref MapIdle2, newValue, cmp);
                } while (originalValue != cmp);
            }
            // Same lock-free removal, applied to MapIdle2.
            remove
            {
                EventHandler<MapIdleEventArgs> originalValue, newValue, cmp;
                originalValue = MapIdle2;
                do
                {
                    cmp = originalValue;
                    // Removes the last matching handler. The result is null once no handlers
                    // remain.
                    newValue = (EventHandler<MapIdleEventArgs>)Delegate.Remove(
                        cmp, value);
                    // Publishes the shorter list only if MapIdle2 is unchanged since the read;
                    // otherwise the loop runs again.
                    originalValue = Interlocked.CompareExchange(
                        ref MapIdle2, newValue, cmp);
                } while (originalValue != cmp);
            }
        }
        /// <summary>
        /// Event that is called when the center of the map has changed.
        /// </summary>
        public event EventHandler<MapCenterChangedEventArgs> MapCenterChanged
        {
            // The public MapCenterChanged event is stored in the private CenterChanged field,
            // using the same compare-and-exchange add.
            add
            {
                EventHandler<MapCenterChangedEventArgs> originalValue, newValue, cmp;
                originalValue = CenterChanged;
                do
                {
                    cmp = originalValue;
                    // Builds a new list from the snapshot; CenterChanged is not touched until the
                    // exchange succeeds.
                    newValue = (EventHandler<MapCenterChangedEventArgs>)Delegate.Combine(
                        cmp, value);
                    // Retries against the newer value if CenterChanged was replaced concurrently.
                    originalValue = Interlocked.CompareExchange(
                        ref CenterChanged, newValue, cmp);
                } while (originalValue != cmp);
            }
            // Lock-free removal from CenterChanged.
            remove
            {
                EventHandler<MapCenterChangedEventArgs> originalValue, newValue, cmp;
                originalValue = CenterChanged;
                do
                {
                    cmp = originalValue;
                    // An unsubscribed handler leaves the list as it was; the last handler leaving
                    // yields null.
                    newValue = (EventHandler<MapCenterChangedEventArgs>)Delegate.Remove(
                        cmp, value);
                    // Retries if another thread updated CenterChanged between the read and the
                    // exchange.
                    originalValue = Interlocked.CompareExchange(
                        ref CenterChanged, newValue, cmp);
                } while (originalValue != cmp);
            }
        }
        /// <summary>
        /// Event that is called when the zoom of the map has changed.
        /// </summary>
        public event EventHandler<MapZoomChangedEventArgs> MapZoomChanged
        {
            // The public MapZoomChanged event is stored in the private ZoomChanged field, using
            // the same compare-and-exchange add.
            add
            {
                EventHandler<MapZoomChangedEventArgs> originalValue, newValue, cmp;
                originalValue = ZoomChanged;
                do
                {
                    cmp = originalValue;
                    // Combine produces a fresh delegate, so code that already copied the old list
                    // keeps invoking the old handlers.
                    newValue = (EventHandler<MapZoomChangedEventArgs>)Delegate.Combine(
                        cmp, value);
                    // Retries until ZoomChanged is swapped from exactly the snapshot that was
                    // combined.
                    originalValue = Interlocked.CompareExchange(
                        ref ZoomChanged, newValue, cmp);
                } while (originalValue != cmp);
            }
            // Lock-free removal from ZoomChanged.
            remove
            {
                EventHandler<MapZoomChangedEventArgs> originalValue, newValue, cmp;
                originalValue = ZoomChanged;
                do
                {
                    cmp = originalValue;
                    // Removes the last occurrence of the handler; the result is null when the list
                    // empties.
                    newValue = (EventHandler<MapZoomChangedEventArgs>)Delegate.Remove(
                        cmp, value);
                    // Retries if ZoomChanged changed concurrently, so a racing add is kept.
                    originalValue = Interlocked.CompareExchange(
                        ref ZoomChanged, newValue, cmp);
                } while (originalValue != cmp);
            }
        }
        #endregion

        /// <summary>
        /// References the associated <see cref="CoreWebView2Environment"/>.
        /// </summary>
        public static CoreWebView2Environment CoreWebView2Environment { get => webView2Environment; private set => webView2Environment = value; }
    }
}
