using System;
using System.Diagnostics;
using System.Runtime.CompilerServices;
using System.Threading;
using System.Threading.Tasks;
using System.Windows.Forms;
using Calvobex.GoogleMap.AutoComplete;
using Calvobex.GoogleMap.DataLayers;
using Calvobex.GoogleMap.Directions;
using Calvobex.GoogleMap.Elevation;
using Calvobex.GoogleMap.Events;
using Calvobex.GoogleMap.FeatureLayers.Collections;
using Calvobex.GoogleMap.Geocoding;
using Calvobex.GoogleMap.Geometry;
using Calvobex.GoogleMap.Kml;
using Calvobex.GoogleMap.Languages;
using Calvobex.GoogleMap.Math;
using Calvobex.GoogleMap.Places;

namespace Calvobex.GoogleMap
{
    /// <summary>
    /// Map-Control (Embedded Google-Map inside a .Net Windows-Forms-Application)
    /// </summary>
    public partial class Map : UserControl, IMapControl
    {
        /// <summary>
        /// Raised when a double-click on the map occurs.
        /// </summary>
        public event EventHandler<MapMouseEventArgs> MapMouseDoubleClick
        {
            add
            {
                EventHandler<MapMouseEventArgs> current = mapMouseDoubleClickHandler;
                EventHandler<MapMouseEventArgs> previous;
                do
                {
                    previous = current;
                    // Delegate.Combine returns a new delegate and leaves the old one unchanged.
                    // Readers holding the old handler keep a consistent invocation list.
                    EventHandler<MapMouseEventArgs> combined = (EventHandler<MapMouseEventArgs>)Delegate.Combine(previous, value);
                    // Lock-free subscribe. If another thread changed the handler field after it
                    // was read, CompareExchange returns that newer value and the loop retries on
                    // it. A concurrent subscription is therefore never lost, and no lock is taken.
                    current = Interlocked.CompareExchange(ref mapMouseDoubleClickHandler, combined, previous);
                }
                while (current != previous);
            }
            remove
            {
                EventHandler<MapMouseEventArgs> current = mapMouseDoubleClickHandler;
                EventHandler<MapMouseEventArgs> previous;
                do
                {
                    previous = current;
                    // Delegate.Remove takes out the last matching occurrence only. A handler added
                    // twice must be removed twice.
                    EventHandler<MapMouseEventArgs> reduced = (EventHandler<MapMouseEventArgs>)Delegate.Remove(previous, value);
                    // Same compare-and-swap retry as in add. Removing a handler that is not
                    // subscribed leaves the list unchanged, and the loop still exits after one
                    // pass.
                    current = Interlocked.CompareExchange(ref mapMouseDoubleClickHandler, reduced, previous);
                }
                while (current != previous);
            }
        }

        /// <summary>
        /// Raised when the Map Controls loses Internet connectivity
        /// </summary>
        public event EventHandler MapNoInternet
        {
            add
            {
                EventHandler current = mapDisposedHandler;
                EventHandler previous;
                do
                {
                    previous = current;
                    EventHandler combined = (EventHandler)Delegate.Combine(previous, value);
                    // Same compare-and-swap loop as the double-click event, keyed on
                    // mapDisposedHandler. Concurrent add and remove calls on this event cannot
                    // overwrite each other.
                    current = Interlocked.CompareExchange(ref mapDisposedHandler, combined, previous);
                }
                while (current != previous);
            }
            remove
            {
                EventHandler current = mapDisposedHandler;
                EventHandler previous;
                do
                {
                    previous = current;
                    EventHandler reduced = (EventHandler)Delegate.Remove(previous, value);
                    // Retries until the swap lands on an unchanged field, so a remove that races
                    // with an add keeps both effects.
                    current = Interlocked.CompareExchange(ref mapDisposedHandler, reduced, previous);
                }
                while (current != previous);
            }
        }

        internal string StatusText
        {
            get { return lastError; }
            set { lastError = value; }
        }

        internal bool IsLoading
        {
            get { return isLoading; }
            private set { isLoading = value; }
        }

        internal SearchPanel OverlayState
        {
            get { return hostControl; }
        }

        /// <summary>
        /// The Google MAP API Key
        /// </summary>
        public string CalvobexGoogleMapLicenseKey
        {
            // Read-only; no setter is shown, so the value only changes through the backing field.
            get { return clientId; }
        }

        /// <summary>
        /// The Google MAP API Key
        /// </summary>
        public string GoogleApiKey
        {
            get { return channelName; }
            set
            {
                channelName = value;
                // The key is also written into the configuration, so the getter and the
                // configuration always hold the same value after a set.
                configuration.Secondary = value;
            }
        }

        public string ProxyIp
        {
            get { return ProxySettings.AutoConfigUrl; }
            // Stored in ProxySettings rather than in a field of this control. The getter reflects
            // whatever ProxySettings currently holds.
            set { ProxySettings.AutoConfigUrl = value; }
        }

        public uint ProxyPort
        {
            get { return ProxySettings.ProxyFlags; }
            // Stored as uint, so negative ports cannot be expressed. Values above 65535 are not
            // rejected here.
            set { ProxySettings.ProxyFlags = value; }
        }

        /// <summary>
        /// Handle the Views feature layer collection.  this is the layers that contain markers and shapes.
        /// </summary>
        public FeatureLayerCollection FeatureLayerCollection
        {
            get { return featureLayerCollection; }
            private set { featureLayerCollection = value; }
        }

        /// <summary>
        /// Used to manipulate the standard Kml file.
        /// </summary>
        public KmlLayerCollection KmlLayerCollection
        {
            get { return kmlLayerCollection; }
            private set { kmlLayerCollection = value; }
        }

        /// <summary>
        /// Used to calculate the distance between a set of lat lng points 
        /// </summary>
        public MathService MathService
        {
            get { return mathService; }
            private set { mathService = value; }
        }

        /// <summary>
        /// Geographic locations on the map to be returned
        /// </summary>
        public GeocodingService GeocodingService
        {
            get { return geocodingService; }
            private set { geocodingService = value; }
        }

        /// <summary>
        /// Get's information about how to go from one place to another
        /// </summary>
        public DirectionsService DirectionsService
        {
            get { return directionsService; }
            private set { directionsService = value; }
        }

        /// <summary>
        /// Provides elevation on the map in specific locations.
        /// </summary>
        public ElevationService ElevationService
        {
            get { return elevationService; }
            private set { elevationService = value; }
        }

        public GeometryService GeometryService
        {
            get { return geometryService; }
            private set { geometryService = value; }
        }

        /// <summary>
        /// Returns places for a requested location 
        /// </summary>
        public PlacesService PlacesService
        {
            get { return placesService; }
            private set { placesService = value; }
        }

        public AutoCompleteService AutoCompleteService
        {
            get { return autoCompleteService; }
            private set { autoCompleteService = value; }
        }

        /// <summary>
        /// This gets the layers how has properties that define more then just a shape.
        /// </summary>
        public DataLayerService DataLayerService
        {
            get { return dataLayerService; }
            private set { dataLayerService = value; }
        }

        /// <summary>
        /// Returns a value that indicates whether the map is initialized.
        /// </summary>
        public bool IsMapInitialized
        {
            get { return isMapInitialized; }
            // Set only from inside the assembly. Callers outside the assembly can observe this
            // flag but cannot change it.
            internal set { isMapInitialized = value; }
        }

        public int MapViewScale
        {
            get { return initialZoom; }
            set
            {
                // Zoom outside 0 to 22 is dropped without error. Setting 30 keeps the previous
                // scale.
                if (value < 0 || value > 22)
                {
                    return;
                }

                // Assignment happens only on change, so setting the current value is a no-op.
                if (initialZoom != value)
                {
                    initialZoom = value;
                }
            }
        }

        public LanguageOption MapLanguage
        {
            get { return languageOption; }
            set { languageOption = value; }
        }

        #region MAP SPECIFIC METHODS
        /// <summary>
        /// Get's the map type
        /// </summary>
        [AsyncStateMachine(typeof(MapTypeIdStateMachine))]
        [DebuggerStepThrough]
        public Task<MapTypeIdOption> GetMapTypeIdAsync()
        {
            MapTypeIdStateMachine stateMachine = new MapTypeIdStateMachine();
            // The state machine reads the control through Owner, so Owner must be set before
            // Start.
            stateMachine.Owner = this;
            stateMachine.Builder = AsyncTaskMethodBuilder<MapTypeIdOption>.Create();
            // State -1 marks the machine as not yet started. The generated MoveNext relies on this
            // value on its first run.
            stateMachine.State = -1;
            // Start runs the state machine synchronously up to its first incomplete await. The
            // returned task may already be completed when the caller receives it.
            stateMachine.Builder.Start(ref stateMachine);
            return stateMachine.Builder.Task;
        }

        /// <summary>
        /// Get's the map zoom:  0 - 22
        /// </summary>
        [AsyncStateMachine(typeof(IntResultStateMachine))]
        [DebuggerStepThrough]
        public Task<int> GetMapZoomAsync()
        {
            IntResultStateMachine stateMachine = new IntResultStateMachine();
            stateMachine.Owner = this;
            stateMachine.Builder = AsyncTaskMethodBuilder<int>.Create();
            stateMachine.State = -1;
            // Same start sequence as GetMapTypeIdAsync. The Task completes with the zoom value the
            // state machine produces.
            stateMachine.Builder.Start(ref stateMachine);
            return stateMachine.Builder.Task;
        }

        /// <summary>
        /// Sets the zoom level of the map.
        /// </summary>
        /// <param name="mapZoom">0 - 22</param>
        public void SetMapZoom(int mapZoom)
        {
            // Runs before the range check, so the canvas is initialized even when the zoom value
            // is rejected.
            canvas.EnsureInitialized();

            // Google Map doesn't support less then 0
            if (mapZoom < 0 || mapZoom > 22)
            {
                // Out-of-range zoom is ignored silently, with no exception. For example, 23 or -1
                // leaves the stored value and the map unchanged.
                return;
            }

            initialHeading = mapZoom;
            // Forwards the accepted value so the live map picks it up. The stored field alone does
            // not change the view.
            eventRouter.SetIndex(initialHeading);
        }
        #endregion
    }
}
