/*
 * Exposes a map user control's notifications as WPF routed events. Each notification has a static
 * routed-event identifier and an instance CLR event whose add and remove accessors forward to
 * UIElement.AddHandler and RemoveHandler with that identifier. Handlers are therefore kept in the
 * element's routed-event handler store rather than in delegate fields. They are invoked when
 * RaiseEvent is given args that carry the matching identifier. The identifiers cover the map
 * itself, shape and pin features, service request completion, KML layers and data features, and
 * per-instance fields hold the collections and service objects each control keeps for itself.
 */
using System.Windows;
using System.Windows.Controls;

namespace Calvobex.GoogleMap
{
    /// <summary>
    /// Map
    /// </summary>
    public partial class Map : UserControl
    {
        /// <summary>
        /// These are static readonly identifiers shared by every Map instance. A static readonly
        /// field can only be assigned during this type's static initialization, so it reads null
        /// before that runs. Each identifier is the key under which handlers are stored and
        /// matched, and AddHandler throws ArgumentNullException if given a null identifier. There
        /// are ninety-nine identifiers; the first eleven concern the map as a whole.
        /// </summary>
        public static readonly RoutedEvent MapInitializedEvent;
        /// <summary>
        /// The idle, type-id, center, zoom and bounds identifiers are each paired below with their
        /// own handler type rather than a shared one, so view-state handlers are not
        /// interchangeable by delegate type.
        /// </summary>
        public static readonly RoutedEvent MapIdleEvent;
        public static readonly RoutedEvent MapTypeIdChangedEvent;
        public static readonly RoutedEvent MapCenterChangedEvent;
        public static readonly RoutedEvent MapZoomChangedEvent;
        public static readonly RoutedEvent MapBoundsChangedEvent;
        /// <summary>
        /// The map has five mouse identifiers: move, up, down, click and double-click. Click is
        /// paired below with MapMouseClickEventHandler, while the other four share
        /// MapMouseEventHandler. AddHandler checks the handler's delegate type against the type the
        /// identifier was registered with and throws ArgumentException on a mismatch.
        /// </summary>
        public static readonly RoutedEvent MapMouseMoveEvent;
        public static readonly RoutedEvent MapMouseUpEvent;
        public static readonly RoutedEvent MapMouseDownEvent;
        public static readonly RoutedEvent MapMouseClickEvent;
        public static readonly RoutedEvent MapMouseDoubleClickEvent;
        /// <summary>
        /// Polyline, polygon, circle and rectangle each get the same eight identifiers, in the same
        /// order: move, out, over, click, double-click, then the drag start, drag and drag end
        /// trio. Adding a notification to one shape kind without the others breaks that symmetry
        /// for subscribers who treat shapes alike.
        /// </summary>
        public static readonly RoutedEvent PolylineMouseMoveEvent;
        public static readonly RoutedEvent PolylineMouseOutEvent;
        public static readonly RoutedEvent PolylineMouseOverEvent;
        public static readonly RoutedEvent PolylineMouseClickEvent;
        public static readonly RoutedEvent PolylineMouseDoubleClickEvent;
        public static readonly RoutedEvent PolylineDragStartEvent;
        public static readonly RoutedEvent PolylineDragEvent;
        public static readonly RoutedEvent PolylineDragEndEvent;
        public static readonly RoutedEvent PolygonMouseMoveEvent;
        public static readonly RoutedEvent PolygonMouseOutEvent;
        public static readonly RoutedEvent PolygonMouseOverEvent;
        public static readonly RoutedEvent PolygonMouseClickEvent;
        public static readonly RoutedEvent PolygonMouseDoubleClickEvent;
        public static readonly RoutedEvent PolygonDragStartEvent;
        public static readonly RoutedEvent PolygonDragEvent;
        public static readonly RoutedEvent PolygonDragEndEvent;
        public static readonly RoutedEvent CircleMouseMoveEvent;
        public static readonly RoutedEvent CircleMouseOutEvent;
        public static readonly RoutedEvent CircleMouseOverEvent;
        public static readonly RoutedEvent CircleMouseClickEvent;
        public static readonly RoutedEvent CircleMouseDoubleClickEvent;
        public static readonly RoutedEvent CircleDragStartEvent;
        public static readonly RoutedEvent CircleDragEvent;
        public static readonly RoutedEvent CircleDragEndEvent;
        public static readonly RoutedEvent RectangleMouseMoveEvent;
        public static readonly RoutedEvent RectangleMouseOutEvent;
        public static readonly RoutedEvent RectangleMouseOverEvent;
        public static readonly RoutedEvent RectangleMouseClickEvent;
        public static readonly RoutedEvent RectangleMouseDoubleClickEvent;
        public static readonly RoutedEvent RectangleDragStartEvent;
        public static readonly RoutedEvent RectangleDragEvent;
        public static readonly RoutedEvent RectangleDragEndEvent;
        /// <summary>
        /// Icon and the bubble, foam and ball pin blocks after it get seven identifiers each. That
        /// is the shape set without mouse move, so over and out mark entering and leaving, but
        /// there is no continuous move notification for these kinds.
        /// </summary>
        public static readonly RoutedEvent IconMouseOverEvent;
        public static readonly RoutedEvent IconMouseOutEvent;
        public static readonly RoutedEvent IconMouseClickEvent;
        public static readonly RoutedEvent IconMouseDoubleClickEvent;
        public static readonly RoutedEvent IconDragStartEvent;
        public static readonly RoutedEvent IconDragEvent;
        public static readonly RoutedEvent IconDragEndEvent;
        public static readonly RoutedEvent BubblePinMouseOverEvent;
        public static readonly RoutedEvent BubblePinMouseOutEvent;
        public static readonly RoutedEvent BubblePinMouseClickEvent;
        public static readonly RoutedEvent BubblePinMouseDoubleClickEvent;
        public static readonly RoutedEvent BubblePinDragStartEvent;
        public static readonly RoutedEvent BubblePinDragEvent;
        public static readonly RoutedEvent BubblePinDragEndEvent;
        public static readonly RoutedEvent FoamPinMouseOverEvent;
        public static readonly RoutedEvent FoamPinMouseOutEvent;
        public static readonly RoutedEvent FoamPinMouseClickEvent;
        public static readonly RoutedEvent FoamPinMouseDoubleClickEvent;
        public static readonly RoutedEvent FoamPinDragStartEvent;
        public static readonly RoutedEvent FoamPinDragEvent;
        public static readonly RoutedEvent FoamPinDragEndEvent;
        public static readonly RoutedEvent BallPinMouseOverEvent;
        public static readonly RoutedEvent BallPinMouseOutEvent;
        public static readonly RoutedEvent BallPinMouseClickEvent;
        public static readonly RoutedEvent BallPinMouseDoubleClickEvent;
        public static readonly RoutedEvent BallPinDragStartEvent;
        public static readonly RoutedEvent BallPinDragEvent;
        public static readonly RoutedEvent BallPinDragEndEvent;
        /// <summary>
        /// Advanced, SVG and glyph pins have four identifiers each: click plus the drag start, drag
        /// and drag end trio. No over, out or double-click identifier is declared for these three
        /// kinds.
        /// </summary>
        public static readonly RoutedEvent AdvancedPinMouseClickEvent;
        public static readonly RoutedEvent AdvancedPinDragStartEvent;
        public static readonly RoutedEvent AdvancedPinDragEvent;
        public static readonly RoutedEvent AdvancedPinDragEndEvent;
        public static readonly RoutedEvent SvgPinMouseClickEvent;
        public static readonly RoutedEvent SvgPinDragStartEvent;
        public static readonly RoutedEvent SvgPinDragEvent;
        public static readonly RoutedEvent SvgPinDragEndEvent;
        public static readonly RoutedEvent GlyphPinMouseClickEvent;
        public static readonly RoutedEvent GlyphPinDragStartEvent;
        public static readonly RoutedEvent GlyphPinDragEvent;
        public static readonly RoutedEvent GlyphPinDragEndEvent;
        /// <summary>
        /// Five identifiers cover completion of geocoding, directions, elevation, places and
        /// place-details requests. Each one is paired below with its own delegate type.
        /// </summary>
        public static readonly RoutedEvent GeocodingCompletedEvent;
        public static readonly RoutedEvent DirectionsServiceCompletedEvent;
        public static readonly RoutedEvent ElevationServiceCompletedEvent;
        public static readonly RoutedEvent PlacesServiceCompletedEvent;
        public static readonly RoutedEvent GetPlaceDetailsCompletedEvent;
        /// <summary>
        /// Three KML layer identifiers cover status change, default viewport change and click.
        /// </summary>
        public static readonly RoutedEvent KmlLayerStatusChangedEvent;
        public static readonly RoutedEvent KmlLayerDefaultViewportChangedEvent;
        public static readonly RoutedEvent KmlLayerClickEvent;
        /// <summary>
        /// There are eight data-feature identifiers: add and remove, plus six mouse notifications
        /// (click, double-click, down, out, over, up). Unlike shapes, data features have no move
        /// identifier and no drag identifiers.
        /// </summary>
        public static readonly RoutedEvent DataFeatureAddEvent;
        public static readonly RoutedEvent DataFeatureRemoveEvent;
        public static readonly RoutedEvent DataFeatureMouseClickEvent;
        public static readonly RoutedEvent DataFeatureMouseDoubleClickEvent;
        public static readonly RoutedEvent DataFeatureMouseDownEvent;
        public static readonly RoutedEvent DataFeatureMouseOutEvent;
        public static readonly RoutedEvent DataFeatureMouseOverEvent;
        public static readonly RoutedEvent DataFeatureMouseUpEvent;

        /// <summary>
        /// These are instance fields, unlike the static identifiers above, so each Map control
        /// holds its own feature layers, KML layers and service objects instead of sharing them
        /// across maps.
        /// </summary>
        private FeatureLayers.Collections.FeatureLayerCollection _featureLayers;
        private Geocodings.Geocoder _geocoder;
        private Directions.DirectionsService _directionsService;
        private Elevations.ElevationService _elevationService;
        private Places.PlacesService _placesService;
        private Kml.KmlLayerCollection _kmlLayers;
        private Data.DataService _dataService;
        private Geometries.GeometryService _geometryService;

        /// <summary>
        /// 地図が初期化された時に発生するイベントです。
        /// </summary>
        public event MapInitializedEventHandler MapInitialized
        {
            // Subscribing with += stores the handler in this element's routed-event store under
            // MapInitializedEvent. Because AddHandler is called without handledEventsToo, the
            // handler is skipped for any raise whose args an earlier handler has already marked
            // Handled.
            add { AddHandler(MapInitializedEvent, value); }
            // The -= operator removes the registration through RemoveHandler. Removing a handler
            // that was never added does nothing, while passing a null handler throws
            // ArgumentNullException.
            remove { RemoveHandler(MapInitializedEvent, value); }
        }

        /// <summary>
        /// 地図がアイドルに移行した時に発生するイベントです。
        /// </summary>
        public event MapIdleEventHandler MapIdle
        {
            // The accessor simply forwards to AddHandler, so callers may also call
            // AddHandler(Map.MapIdleEvent, handler, true) directly to receive idle notifications
            // that were already handled. Such registrations live in the same store, but the event
            // syntax cannot add or remove them.
            add { AddHandler(MapIdleEvent, value); }
            // RemoveHandler matches by delegate equality. A lambda written again with identical
            // code is a different delegate and removes nothing, so keep the delegate instance that
            // was added if it must be removed later.
            remove { RemoveHandler(MapIdleEvent, value); }
        }

        /// <summary>
        /// 地図の設定タイプが切り替わったときに発生するイベントです。
        /// </summary>
        public event MapTypeIdChangedEventHandler MapTypeIdChanged
        {
            // Adding the same delegate twice stores two entries. The handler then runs twice per
            // raise and needs two removals before it stops.
            add { AddHandler(MapTypeIdChangedEvent, value); }
            remove { RemoveHandler(MapTypeIdChangedEvent, value); }
        }

        /// <summary>
        /// 地図の中心が変更されたときに発生するイベントです。
        /// </summary>
        public event MapCenterChangedEventHandler MapCenterChanged
        {
            // The control keeps a strong reference to each subscribed delegate and therefore to
            // its target object. A subscriber stays reachable for as long as this control does
            // unless it unsubscribes.
            add { AddHandler(MapCenterChangedEvent, value); }
            remove { RemoveHandler(MapCenterChangedEvent, value); }
        }

        /// <summary>
        /// 地図のズームが変更されたときに発生するイベントです。
        /// </summary>
        public event MapZoomChangedEventHandler MapZoomChanged
        {
            // The handler arrives at AddHandler as System.Delegate, so the
            // MapZoomChangedEventHandler type written here is checked against the identifier's
            // registered handler type only at run time. A mismatch compiles but throws
            // ArgumentException on the first +=.
            add { AddHandler(MapZoomChangedEvent, value); }
            remove { RemoveHandler(MapZoomChangedEvent, value); }
        }

        /// <summary>
        /// 表示している座標の範囲が変更された時に発生するイベントです。
        /// </summary>
        public event MapBoundsChangedEventHandler MapBoundsChanged
        {
            // On this element, handlers run in the order they were added. An earlier bounds
            // handler that sets Handled hides the change from later handlers that were added
            // without handledEventsToo.
            add { AddHandler(MapBoundsChangedEvent, value); }
            remove { RemoveHandler(MapBoundsChangedEvent, value); }
        }

        /// <summary>
        /// マウスカーソルが移動したときに発生するイベントです。
        /// </summary>
        public event MapMouseEventHandler MapMouseMove
        {
            // Every raise of mouse move calls every handler registered here, so the cost of a
            // MapMouseMove handler is paid once per notification, however frequent those are.
            add { AddHandler(MapMouseMoveEvent, value); }
            remove { RemoveHandler(MapMouseMoveEvent, value); }
        }

        /// <summary>
        /// マウスボタンが離されたときに発生するイベントです。
        /// </summary>
        public event MapMouseEventHandler MapMouseUp
        {
            // Up and down are separate registrations from click. A subscriber that needs
            // press-and-release pairing must listen to both, and nothing in these accessors links
            // one to the other.
            add { AddHandler(MapMouseUpEvent, value); }
            remove { RemoveHandler(MapMouseUpEvent, value); }
        }

        /// <summary>
        /// マウスボタンが押された時に発生するイベントです。
        /// </summary>
        public event MapMouseEventHandler MapMouseDown
        {
            add { AddHandler(MapMouseDownEvent, value); }
            remove { RemoveHandler(MapMouseDownEvent, value); }
        }

        /// <summary>
        /// マウスボタンがクリックされたときに発生するイベントです。
        /// </summary>
        public event MapMouseClickEventHandler MapMouseClick
        {
            // Click alone among the map mouse events uses MapMouseClickEventHandler. Changing this
            // accessor's delegate type without changing the identifier's registration compiles,
            // but makes AddHandler throw ArgumentException at subscription.
            add { AddHandler(MapMouseClickEvent, value); }
            remove { RemoveHandler(MapMouseClickEvent, value); }
        }

        /// <summary>
        /// マウスボタンがダブルクリックされたときに発生するイベントです。
        /// </summary>
        public event MapMouseEventHandler MapMouseDoubleClick
        {
            // Double-click takes the same delegate type as move, up and down rather than the click
            // type used by MapMouseClick.
            add { AddHandler(MapMouseDoubleClickEvent, value); }
            remove { RemoveHandler(MapMouseDoubleClickEvent, value); }
        }

        /// <summary>
        /// ポリラインの上でマウスカーソルが移動したときに発生するイベントです。
        /// </summary>
        public event FeatureMouseEventHandler PolylineMouseMove
        {
            // Feature accessors follow the same forwarding pattern as the map ones; only the
            // identifier and delegate type change. A handler meant for every shape kind must
            // subscribe to each kind's move event separately, since polyline, polygon, circle and
            // rectangle each have their own identifier.
            add { AddHandler(PolylineMouseMoveEvent, value); }
            remove { RemoveHandler(PolylineMouseMoveEvent, value); }
        }

        /// <summary>
        /// ポリラインの上でマウスカーソルが外に移動したときに発生するイベントです。
        /// </summary>
        public event FeatureMouseEventHandler PolylineMouseOut
        {
            // MouseOut and MouseOver are separate identifiers, so hover tracking needs both
            // subscriptions. These accessors do not pair an out with an earlier over.
            add { AddHandler(PolylineMouseOutEvent, value); }
            remove { RemoveHandler(PolylineMouseOutEvent, value); }
        }

        /// <summary>
        /// ポリラインの上にマウスカーソルが移動したときに発生するイベントです。
        /// </summary>
        public event FeatureMouseEventHandler PolylineMouseOver
        {
            add { AddHandler(PolylineMouseOverEvent, value); }
            remove { RemoveHandler(PolylineMouseOverEvent, value); }
        }

        /// <summary>
        /// ポリラインがクリックされたときに発生するイベントです。
        /// </summary>
        public event FeatureMouseClickEventHandler PolylineMouseClick
        {
            // Feature clicks use FeatureMouseClickEventHandler, while every other feature mouse
            // and drag event uses FeatureMouseEventHandler. The same split appears in each shape
            // and pin block.
            add { AddHandler(PolylineMouseClickEvent, value); }
            remove { RemoveHandler(PolylineMouseClickEvent, value); }
        }

        /// <summary>
        /// ポリラインがダブルクリックされたときに発生するイベントです。
        /// </summary>
        public event FeatureMouseEventHandler PolylineMouseDoubleClick
        {
            add { AddHandler(PolylineMouseDoubleClickEvent, value); }
            remove { RemoveHandler(PolylineMouseDoubleClickEvent, value); }
        }

        /// <summary>
        /// ポリラインのドラッグが開始されたときに発生するイベントです。
        /// </summary>
        public event FeatureMouseEventHandler PolylineDragStart
        {
            // Drag start, drag and drag end are independent registrations. A subscriber that
            // tracks a drag needs all three, and one that subscribes mid-drag receives drag and
            // end without ever seeing a start.
            add { AddHandler(PolylineDragStartEvent, value); }
            remove { RemoveHandler(PolylineDragStartEvent, value); }
        }

        /// <summary>
        /// ポリラインがドラッグされている時に発生するイベントです。
        /// </summary>
        public event FeatureMouseEventHandler PolylineDrag
        {
            add { AddHandler(PolylineDragEvent, value); }
            remove { RemoveHandler(PolylineDragEvent, value); }
        }

        /// <summary>
        /// ポリラインのドラッグが終了されたときに発生するイベントです。
        /// </summary>
        public event FeatureMouseEventHandler PolylineDragEnd
        {
            add { AddHandler(PolylineDragEndEvent, value); }
            remove { RemoveHandler(PolylineDragEndEvent, value); }
        }

        /// <summary>
        /// ポリゴンの上でマウスカーソルが移動したときに発生するイベントです。
        /// </summary>
        public event FeatureMouseEventHandler PolygonMouseMove
        {
            // The polygon block mirrors the polyline block accessor for accessor. When a
            // notification is added or renamed, keep all four shape blocks in step so that code
            // written against one kind carries over to the others.
            add { AddHandler(PolygonMouseMoveEvent, value); }
            remove { RemoveHandler(PolygonMouseMoveEvent, value); }
        }

        /// <summary>
        /// ポリゴンの上でマウスカーソルが外に移動したときに発生するイベントです。
        /// </summary>
        public event FeatureMouseEventHandler PolygonMouseOut
        {
            add { AddHandler(PolygonMouseOutEvent, value); }
            remove { RemoveHandler(PolygonMouseOutEvent, value); }
        }

        /// <summary>
        /// ポリゴンの上にマウスカーソルが移動したときに発生するイベントです。
        /// </summary>
        public event FeatureMouseEventHandler PolygonMouseOver
        {
            add { AddHandler(PolygonMouseOverEvent, value); }
            remove { RemoveHandler(PolygonMouseOverEvent, value); }
        }

        /// <summary>
        /// ポリゴンがクリックされたときに発生するイベントです。
        /// </summary>
        public event FeatureMouseClickEventHandler PolygonMouseClick
        {
            // Polygon click has the same click-specific delegate type as polyline click, so one
            // compatible method can be attached to both events.
            add { AddHandler(PolygonMouseClickEvent, value); }
            remove { RemoveHandler(PolygonMouseClickEvent, value); }
        }

        /// <summary>
        /// ポリゴンがダブルクリックされたときに発生するイベントです。
        /// </summary>
        public event FeatureMouseEventHandler PolygonMouseDoubleClick
        {
            add { AddHandler(PolygonMouseDoubleClickEvent, value); }
            remove { RemoveHandler(PolygonMouseDoubleClickEvent, value); }
        }

        /// <summary>
        /// ポリゴンのドラッグが開始されたときに発生するイベントです。
        /// </summary>
        public event FeatureMouseEventHandler PolygonDragStart
        {
            add { AddHandler(PolygonDragStartEvent, value); }
            remove { RemoveHandler(PolygonDragStartEvent, value); }
        }

        /// <summary>
        /// ポリゴンがドラッグされている時に発生するイベントです。
        /// </summary>
        public event FeatureMouseEventHandler PolygonDrag
        {
            add { AddHandler(PolygonDragEvent, value); }
            remove { RemoveHandler(PolygonDragEvent, value); }
        }

        /// <summary>
        /// ポリゴンのドラッグが終了されたときに発生するイベントです。
        /// </summary>
        public event FeatureMouseEventHandler PolygonDragEnd
        {
            add { AddHandler(PolygonDragEndEvent, value); }
            remove { RemoveHandler(PolygonDragEndEvent, value); }
        }

        /// <summary>
        /// 円の上でマウスカーソルが移動したときに発生するイベントです。
        /// </summary>
        public event FeatureMouseEventHandler CircleMouseMove
        {
            // The circle block repeats the eight-accessor shape pattern with circle identifiers.
            // Circle handlers are kept apart from polygon and rectangle handlers even though they
            // share delegate types.
            add { AddHandler(CircleMouseMoveEvent, value); }
            remove { RemoveHandler(CircleMouseMoveEvent, value); }
        }

        /// <summary>
        /// 円の上でマウスカーソルが外に移動したときに発生するイベントです。
        /// </summary>
        public event FeatureMouseEventHandler CircleMouseOut
        {
            add { AddHandler(CircleMouseOutEvent, value); }
            remove { RemoveHandler(CircleMouseOutEvent, value); }
        }

        /// <summary>
        /// 円の上にマウスカーソルが移動したときに発生するイベントです。
        /// </summary>
        public event FeatureMouseEventHandler CircleMouseOver
        {
            add { AddHandler(CircleMouseOverEvent, value); }
            remove { RemoveHandler(CircleMouseOverEvent, value); }
        }

        /// <summary>
        /// 円がクリックされたときに発生するイベントです。
        /// </summary>
        public event FeatureMouseClickEventHandler CircleMouseClick
        {
            // Circle click follows the feature click convention: a FeatureMouseClickEventHandler
            // registered under the circle's own identifier.
            add { AddHandler(CircleMouseClickEvent, value); }
            remove { RemoveHandler(CircleMouseClickEvent, value); }
        }

        /// <summary>
        /// 円がダブルクリックされたときに発生するイベントです。
        /// </summary>
        public event FeatureMouseEventHandler CircleMouseDoubleClick
        {
            add { AddHandler(CircleMouseDoubleClickEvent, value); }
            remove { RemoveHandler(CircleMouseDoubleClickEvent, value); }
        }

        /// <summary>
        /// 円のドラッグが開始されたときに発生するイベントです。
        /// </summary>
        public event FeatureMouseEventHandler CircleDragStart
        {
            add { AddHandler(CircleDragStartEvent, value); }
            remove { RemoveHandler(CircleDragStartEvent, value); }
        }

        /// <summary>
        /// 円がドラッグされている時に発生するイベントです。
        /// </summary>
        public event FeatureMouseEventHandler CircleDrag
        {
            add { AddHandler(CircleDragEvent, value); }
            remove { RemoveHandler(CircleDragEvent, value); }
        }

        /// <summary>
        /// 円のドラッグが終了されたときに発生するイベントです。
        /// </summary>
        public event FeatureMouseEventHandler CircleDragEnd
        {
            add { AddHandler(CircleDragEndEvent, value); }
            remove { RemoveHandler(CircleDragEndEvent, value); }
        }

        /// <summary>
        /// 長方形の上でマウスカーソルが移動したときに発生するイベントです。
        /// </summary>
        public event FeatureMouseEventHandler RectangleMouseMove
        {
            // The rectangle block is the last of the four shape blocks and follows the same move,
            // out, over, click, double-click and drag order.
            add { AddHandler(RectangleMouseMoveEvent, value); }
            remove { RemoveHandler(RectangleMouseMoveEvent, value); }
        }

        /// <summary>
        /// 長方形の上でマウスカーソルが外に移動したときに発生するイベントです。
        /// </summary>
        public event FeatureMouseEventHandler RectangleMouseOut
        {
            add { AddHandler(RectangleMouseOutEvent, value); }
            remove { RemoveHandler(RectangleMouseOutEvent, value); }
        }

        /// <summary>
        /// 長方形の上にマウスカーソルが移動したときに発生するイベントです。
        /// </summary>
        public event FeatureMouseEventHandler RectangleMouseOver
        {
            add { AddHandler(RectangleMouseOverEvent, value); }
            remove { RemoveHandler(RectangleMouseOverEvent, value); }
        }

        /// <summary>
        /// 長方形がクリックされたときに発生するイベントです。
        /// </summary>
        public event FeatureMouseClickEventHandler RectangleMouseClick
        {
            // Rectangle click uses the feature click delegate type, like the other shape clicks.
            add { AddHandler(RectangleMouseClickEvent, value); }
            remove { RemoveHandler(RectangleMouseClickEvent, value); }
        }

        /// <summary>
        /// 長方形がダブルクリックされたときに発生するイベントです。
        /// </summary>
        public event FeatureMouseEventHandler RectangleMouseDoubleClick
        {
            add { AddHandler(RectangleMouseDoubleClickEvent, value); }
            remove { RemoveHandler(RectangleMouseDoubleClickEvent, value); }
        }

        /// <summary>
        /// 長方形のドラッグが開始されたときに発生するイベントです。
        /// </summary>
        public event FeatureMouseEventHandler RectangleDragStart
        {
            add { AddHandler(RectangleDragStartEvent, value); }
            remove { RemoveHandler(RectangleDragStartEvent, value); }
        }

        /// <summary>
        /// 長方形がドラッグされている時に発生するイベントです。
        /// </summary>
        public event FeatureMouseEventHandler RectangleDrag
        {
            add { AddHandler(RectangleDragEvent, value); }
            remove { RemoveHandler(RectangleDragEvent, value); }
        }

        /// <summary>
        /// 長方形のドラッグが終了されたときに発生するイベントです。
        /// </summary>
        public event FeatureMouseEventHandler RectangleDragEnd
        {
            add { AddHandler(RectangleDragEndEvent, value); }
            remove { RemoveHandler(RectangleDragEndEvent, value); }
        }

        /// <summary>
        /// アイコンの上にマウスカーソルが移動したときに発生するイベントです。
        /// </summary>
        public event FeatureMouseEventHandler IconMouseOver
        {
            // Icon accessors start at mouse over. No icon move accessor exists, which matches the
            // seven identifiers declared for icons.
            add { AddHandler(IconMouseOverEvent, value); }
            remove { RemoveHandler(IconMouseOverEvent, value); }
        }

        /// <summary>
        /// アイコンの上からマウスカーソルが外に移動したときに発生するイベントです。
        /// </summary>
        public event FeatureMouseEventHandler IconMouseOut
        {
            add { AddHandler(IconMouseOutEvent, value); }
            remove { RemoveHandler(IconMouseOutEvent, value); }
        }

        /// <summary>
        /// アイコンがクリックされたときに発生するイベントです。
        /// </summary>
        public event FeatureMouseClickEventHandler IconMouseClick
        {
            // Icon click keeps the feature click delegate type, so pin and shape click handlers of
            // compatible signature can be attached here as well.
            add { AddHandler(IconMouseClickEvent, value); }
            remove { RemoveHandler(IconMouseClickEvent, value); }
        }

        /// <summary>
        /// アイコンがダブルクリックされたときに発生するイベントです。
        /// </summary>
        public event FeatureMouseEventHandler IconMouseDoubleClick
        {
            add { AddHandler(IconMouseDoubleClickEvent, value); }
            remove { RemoveHandler(IconMouseDoubleClickEvent, value); }
        }

        /// <summary>
        /// アイコンのドラッグが開始されたときに発生するイベントです。
        /// </summary>
        public event FeatureMouseEventHandler IconDragStart
        {
            add { AddHandler(IconDragStartEvent, value); }
            remove { RemoveHandler(IconDragStartEvent, value); }
        }

        /// <summary>
        /// アイコンがドラッグされている時に発生するイベントです。
        /// </summary>
        public event FeatureMouseEventHandler IconDrag
        {
            add { AddHandler(IconDragEvent, value); }
            remove { RemoveHandler(IconDragEvent, value); }
        }

        /// <summary>
        /// アイコンのドラッグが終了されたときに発生するイベントです。
        /// </summary>
        public event FeatureMouseEventHandler IconDragEnd
        {
            add { AddHandler(IconDragEndEvent, value); }
            remove { RemoveHandler(IconDragEndEvent, value); }
        }

        /// <summary>
        /// 吹き出しピンの上にマウスカーソルが移動したときに発生するイベントです。
        /// </summary>
        public event FeatureMouseEventHandler BubblePinMouseOver
        {
            // The bubble pin block repeats the icon block's seven accessors with bubble-pin
            // identifiers.
            add { AddHandler(BubblePinMouseOverEvent, value); }
            remove { RemoveHandler(BubblePinMouseOverEvent, value); }
        }

        /// <summary>
        /// 吹き出しピンの上からマウスカーソルが外に移動したときに発生するイベントです。
        /// </summary>
        public event FeatureMouseEventHandler BubblePinMouseOut
        {
            add { AddHandler(BubblePinMouseOutEvent, value); }
            remove { RemoveHandler(BubblePinMouseOutEvent, value); }
        }

        /// <summary>
        /// 吹き出しピンがクリックされたときに発生するイベントです。
        /// </summary>
        public event FeatureMouseClickEventHandler BubblePinMouseClick
        {
            add { AddHandler(BubblePinMouseClickEvent, value); }
            remove { RemoveHandler(BubblePinMouseClickEvent, value); }
        }

        /// <summary>
        /// 吹き出しピンがダブルクリックされたときに発生するイベントです。
        /// </summary>
        public event FeatureMouseEventHandler BubblePinMouseDoubleClick
        {
            add { AddHandler(BubblePinMouseDoubleClickEvent, value); }
            remove { RemoveHandler(BubblePinMouseDoubleClickEvent, value); }
        }

        /// <summary>
        /// 吹き出しピンのドラッグが開始されたときに発生するイベントです。
        /// </summary>
        public event FeatureMouseEventHandler BubblePinDragStart
        {
            add { AddHandler(BubblePinDragStartEvent, value); }
            remove { RemoveHandler(BubblePinDragStartEvent, value); }
        }

        /// <summary>
        /// 吹き出しピンがドラッグされている時に発生するイベントです。
        /// </summary>
        public event FeatureMouseEventHandler BubblePinDrag
        {
            add { AddHandler(BubblePinDragEvent, value); }
            remove { RemoveHandler(BubblePinDragEvent, value); }
        }

        /// <summary>
        /// 吹き出しピンのドラッグが終了されたときに発生するイベントです。
        /// </summary>
        public event FeatureMouseEventHandler BubblePinDragEnd
        {
            add { AddHandler(BubblePinDragEndEvent, value); }
            remove { RemoveHandler(BubblePinDragEndEvent, value); }
        }

        /// <summary>
        /// 泡ピンの上にマウスカーソルが移動したときに発生するイベントです。
        /// </summary>
        public event FeatureMouseEventHandler FoamPinMouseOver
        {
            // The foam pin block repeats the same seven-accessor set as the icon and bubble pins.
            add { AddHandler(FoamPinMouseOverEvent, value); }
            remove { RemoveHandler(FoamPinMouseOverEvent, value); }
        }

        /// <summary>
        /// 泡ピンの上からマウスカーソルが外に移動したときに発生するイベントです。
        /// </summary>
        public event FeatureMouseEventHandler FoamPinMouseOut
        {
            add { AddHandler(FoamPinMouseOutEvent, value); }
            remove { RemoveHandler(FoamPinMouseOutEvent, value); }
        }

        /// <summary>
        /// 泡ピンがクリックされたときに発生するイベントです。
        /// </summary>
        public event FeatureMouseClickEventHandler FoamPinMouseClick
        {
            add { AddHandler(FoamPinMouseClickEvent, value); }
            remove { RemoveHandler(FoamPinMouseClickEvent, value); }
        }

        /// <summary>
        /// 泡ピンがダブルクリックされたときに発生するイベントです。
        /// </summary>
        public event FeatureMouseEventHandler FoamPinMouseDoubleClick
        {
            add { AddHandler(FoamPinMouseDoubleClickEvent, value); }
            remove { RemoveHandler(FoamPinMouseDoubleClickEvent, value); }
        }

        /// <summary>
        /// 泡ピンのドラッグが開始されたときに発生するイベントです。
        /// </summary>
        public event FeatureMouseEventHandler FoamPinDragStart
        {
            add { AddHandler(FoamPinDragStartEvent, value); }
            remove { RemoveHandler(FoamPinDragStartEvent, value); }
        }

        /// <summary>
        /// 泡ピンがドラッグされている時に発生するイベントです。
        /// </summary>
        public event FeatureMouseEventHandler FoamPinDrag
        {
            add { AddHandler(FoamPinDragEvent, value); }
            remove { RemoveHandler(FoamPinDragEvent, value); }
        }

        /// <summary>
        /// 泡ピンのドラッグが終了されたときに発生するイベントです。
        /// </summary>
        public event FeatureMouseEventHandler FoamPinDragEnd
        {
            add { AddHandler(FoamPinDragEndEvent, value); }
            remove { RemoveHandler(FoamPinDragEndEvent, value); }
        }

        /// <summary>
        /// 球ピンの上にマウスカーソルが移動したときに発生するイベントです。
        /// </summary>
        public event FeatureMouseEventHandler BallPinMouseOver
        {
            // The ball pin block is the last of the four seven-accessor pin kinds and follows the
            // same order.
            add { AddHandler(BallPinMouseOverEvent, value); }
            remove { RemoveHandler(BallPinMouseOverEvent, value); }
        }

        /// <summary>
        /// 球ピンの上からマウスカーソルが外に移動したときに発生するイベントです。
        /// </summary>
        public event FeatureMouseEventHandler BallPinMouseOut
        {
            add { AddHandler(BallPinMouseOutEvent, value); }
            remove { RemoveHandler(BallPinMouseOutEvent, value); }
        }

        /// <summary>
        /// 球ピンがクリックされたときに発生するイベントです。
        /// </summary>
        public event FeatureMouseClickEventHandler BallPinMouseClick
        {
            add { AddHandler(BallPinMouseClickEvent, value); }
            remove { RemoveHandler(BallPinMouseClickEvent, value); }
        }

        /// <summary>
        /// 球ピンがダブルクリックされたときに発生するイベントです。
        /// </summary>
        public event FeatureMouseEventHandler BallPinMouseDoubleClick
        {
            add { AddHandler(BallPinMouseDoubleClickEvent, value); }
            remove { RemoveHandler(BallPinMouseDoubleClickEvent, value); }
        }

        /// <summary>
        /// 球ピンのドラッグが開始されたときに発生するイベントです。
        /// </summary>
        public event FeatureMouseEventHandler BallPinDragStart
        {
            add { AddHandler(BallPinDragStartEvent, value); }
            remove { RemoveHandler(BallPinDragStartEvent, value); }
        }

        /// <summary>
        /// 球ピンがドラッグされている時に発生するイベントです。
        /// </summary>
        public event FeatureMouseEventHandler BallPinDrag
        {
            add { AddHandler(BallPinDragEvent, value); }
            remove { RemoveHandler(BallPinDragEvent, value); }
        }

        /// <summary>
        /// 球ピンのドラッグが終了されたときに発生するイベントです。
        /// </summary>
        public event FeatureMouseEventHandler BallPinDragEnd
        {
            add { AddHandler(BallPinDragEndEvent, value); }
            remove { RemoveHandler(BallPinDragEndEvent, value); }
        }

        /// <summary>
        /// 高度ピンがクリックされたときに発生するイベントです。
        /// </summary>
        public event FeatureMouseClickEventHandler AdvancedPinMouseClick
        {
            // Advanced pins expose click through FeatureMouseClickEventHandler like other
            // features. There are no over, out or double-click accessors for them, so hover
            // handling is not available through these events.
            add { AddHandler(AdvancedPinMouseClickEvent, value); }
            remove { RemoveHandler(AdvancedPinMouseClickEvent, value); }
        }

        /// <summary>
        /// 高度ピンのドラッグが開始されたときに発生するイベントです。
        /// </summary>
        public event FeatureMouseEventHandler AdvancedPinDragStart
        {
            // The advanced pin drag trio uses FeatureMouseEventHandler, the same type as the shape
            // and other pin drag events.
            add { AddHandler(AdvancedPinDragStartEvent, value); }
            remove { RemoveHandler(AdvancedPinDragStartEvent, value); }
        }

        /// <summary>
        /// 高度ピンがドラッグされている時に発生するイベントです。
        /// </summary>
        public event FeatureMouseEventHandler AdvancedPinDrag
        {
            add { AddHandler(AdvancedPinDragEvent, value); }
            remove { RemoveHandler(AdvancedPinDragEvent, value); }
        }

        /// <summary>
        /// 高度ピンのドラッグが終了されたときに発生するイベントです。
        /// </summary>
        public event FeatureMouseEventHandler AdvancedPinDragEnd
        {
            add { AddHandler(AdvancedPinDragEndEvent, value); }
            remove { RemoveHandler(AdvancedPinDragEndEvent, value); }
        }

        /// <summary>
        /// SVGで描画されたピンがクリックされたときに発生するイベントです。
        /// </summary>
        public event FeatureMouseClickEventHandler SvgPinMouseClick
        {
            // SVG pins have the same four accessors as advanced pins: a click and the drag trio.
            add { AddHandler(SvgPinMouseClickEvent, value); }
            remove { RemoveHandler(SvgPinMouseClickEvent, value); }
        }

        /// <summary>
        /// SVGで描画されたピンのドラッグが開始されたときに発生するイベントです。
        /// </summary>
        public event FeatureMouseEventHandler SvgPinDragStart
        {
            add { AddHandler(SvgPinDragStartEvent, value); }
            remove { RemoveHandler(SvgPinDragStartEvent, value); }
        }

        /// <summary>
        /// SVGで描画されたピンがドラッグされている時に発生するイベントです。
        /// </summary>
        public event FeatureMouseEventHandler SvgPinDrag
        {
            add { AddHandler(SvgPinDragEvent, value); }
            remove { RemoveHandler(SvgPinDragEvent, value); }
        }

        /// <summary>
        /// SVGで描画されたピンのドラッグが終了されたときに発生するイベントです。
        /// </summary>
        public event FeatureMouseEventHandler SvgPinDragEnd
        {
            add { AddHandler(SvgPinDragEndEvent, value); }
            remove { RemoveHandler(SvgPinDragEndEvent, value); }
        }

        /// <summary>
        /// グリフピンがクリックされたときに発生するイベントです。
        /// </summary>
        public event FeatureMouseClickEventHandler GlyphPinMouseClick
        {
            // Glyph pins have the same four-accessor set as advanced and SVG pins and close the
            // pin blocks.
            add { AddHandler(GlyphPinMouseClickEvent, value); }
            remove { RemoveHandler(GlyphPinMouseClickEvent, value); }
        }

        /// <summary>
        /// グリフピンのドラッグが開始されたときに発生するイベントです。
        /// </summary>
        public event FeatureMouseEventHandler GlyphPinDragStart
        {
            add { AddHandler(GlyphPinDragStartEvent, value); }
            remove { RemoveHandler(GlyphPinDragStartEvent, value); }
        }

        /// <summary>
        /// グリフピンがドラッグされている時に発生するイベントです。
        /// </summary>
        public event FeatureMouseEventHandler GlyphPinDrag
        {
            add { AddHandler(GlyphPinDragEvent, value); }
            remove { RemoveHandler(GlyphPinDragEvent, value); }
        }

        /// <summary>
        /// グリフピンのドラッグが終了されたときに発生するイベントです。
        /// </summary>
        public event FeatureMouseEventHandler GlyphPinDragEnd
        {
            add { AddHandler(GlyphPinDragEndEvent, value); }
            remove { RemoveHandler(GlyphPinDragEndEvent, value); }
        }

        /// <summary>
        /// 地理コードリクエストの実行が完了した時に発生するイベントです。
        /// </summary>
        public event GeocodingCompletedEventHandler GeocodingCompleted
        {
            // Each service completion has its own delegate type rather than a shared one, so
            // handlers are typed per service, and geocoding handlers are registered only under
            // GeocodingCompletedEvent.
            add { AddHandler(GeocodingCompletedEvent, value); }
            remove { RemoveHandler(GeocodingCompletedEvent, value); }
        }

        /// <summary>
        /// ルート検索リクエストの実行が完了した時に発生するイベントです。
        /// </summary>
        public event DirectionsCompletedEventHandler DirectionsServiceCompleted
        {
            // The directions completion is exposed under the name DirectionsServiceCompleted but
            // is typed as DirectionsCompletedEventHandler. Search for both names when tracing its
            // handlers.
            add { AddHandler(DirectionsServiceCompletedEvent, value); }
            remove { RemoveHandler(DirectionsServiceCompletedEvent, value); }
        }

        /// <summary>
        /// 標高データリクエストの実行が完了した時に発生するイベントです。
        /// </summary>
        public event ElevationServiceCompletedEventHandler ElevationServiceCompleted
        {
            add { AddHandler(ElevationServiceCompletedEvent, value); }
            remove { RemoveHandler(ElevationServiceCompletedEvent, value); }
        }

        /// <summary>
        /// 場所リクエストの実行が完了した時に発生するイベントです。
        /// </summary>
        public event PlacesCompletedEventHandler PlacesServiceCompleted
        {
            // The places completion is exposed under the name PlacesServiceCompleted but uses
            // PlacesCompletedEventHandler, following the same naming split as directions.
            add { AddHandler(PlacesServiceCompletedEvent, value); }
            remove { RemoveHandler(PlacesServiceCompletedEvent, value); }
        }

        /// <summary>
        /// 場所の詳細情報リクエストの実行が完了した時に発生するイベントです。
        /// </summary>
        public event GetPlaceDetailsCompletedEventHandler GetPlaceDetailsCompleted
        {
            add { AddHandler(GetPlaceDetailsCompletedEvent, value); }
            remove { RemoveHandler(GetPlaceDetailsCompletedEvent, value); }
        }

        /// <summary>
        /// KML/KMZファイルの情報を取得した時に発生するイベントです。
        /// </summary>
        public event KmlLayerStatusChangedEventHandler KmlLayerStatusChanged
        {
            // The KML status, viewport and click events each have a dedicated delegate type. A
            // handler for one cannot be registered under another's identifier without failing
            // AddHandler's type check.
            add { AddHandler(KmlLayerStatusChangedEvent, value); }
            remove { RemoveHandler(KmlLayerStatusChangedEvent, value); }
        }

        /// <summary>
        /// KML/KMZレイヤーを追加／削除した際に発生するイベントです。
        /// </summary>
        public event KmlLayerDefaultViewportChangedEventHandler KmlLayerDefaultViewportChanged
        {
            add { AddHandler(KmlLayerDefaultViewportChangedEvent, value); }
            remove { RemoveHandler(KmlLayerDefaultViewportChangedEvent, value); }
        }

        /// <summary>
        /// KML/KMZ内のアイコンがクリックされたときに発生するイベントです。
        /// </summary>
        public event KmlLayerClickEventHandler KmlLayerClick
        {
            add { AddHandler(KmlLayerClickEvent, value); }
            remove { RemoveHandler(KmlLayerClickEvent, value); }
        }

        /// <summary>
        /// フィーチャーが作成されたときに発生するイベントです。
        /// </summary>
        public event MapDataFeatureAddEventHandler DataFeatureAdd
        {
            // Data-feature add and remove each have their own delegate type, separate from the
            // data mouse events that follow.
            add { AddHandler(DataFeatureAddEvent, value); }
            remove { RemoveHandler(DataFeatureAddEvent, value); }
        }

        /// <summary>
        /// フィーチャーが削除されたときに発生するイベントです。
        /// </summary>
        public event MapDataFeatureRemoveEventHandler DataFeatureRemove
        {
            add { AddHandler(DataFeatureRemoveEvent, value); }
            remove { RemoveHandler(DataFeatureRemoveEvent, value); }
        }

        /// <summary>
        /// フィーチャーにマウスイベントが発生したときに発生するイベントです。
        /// </summary>
        public event MapDataFeatureMouseClickEventHandler DataFeatureMouseClick
        {
            // Data-feature click uses MapDataFeatureMouseClickEventHandler, while the other five
            // data mouse events share MapDataFeatureMouseEventHandler, mirroring the click split
            // used for the map and for features.
            add { AddHandler(DataFeatureMouseClickEvent, value); }
            remove { RemoveHandler(DataFeatureMouseClickEvent, value); }
        }

        /// <summary>
        /// フィーチャーにマウスイベントが発生したときに発生するイベントです。
        /// </summary>
        public event MapDataFeatureMouseEventHandler DataFeatureMouseDoubleClick
        {
            add { AddHandler(DataFeatureMouseDoubleClickEvent, value); }
            remove { RemoveHandler(DataFeatureMouseDoubleClickEvent, value); }
        }

        /// <summary>
        /// フィーチャーにマウスイベントが発生したときに発生するイベントです。
        /// </summary>
        public event MapDataFeatureMouseEventHandler DataFeatureMouseDown
        {
            // Down, out, over and up for data features are separate registrations, so a
            // press-release or enter-leave pairing needs two subscriptions each.
            add { AddHandler(DataFeatureMouseDownEvent, value); }
            remove { RemoveHandler(DataFeatureMouseDownEvent, value); }
        }

        /// <summary>
        /// フィーチャーにマウスイベントが発生したときに発生するイベントです。
        /// </summary>
        public event MapDataFeatureMouseEventHandler DataFeatureMouseOut
        {
            add { AddHandler(DataFeatureMouseOutEvent, value); }
            remove { RemoveHandler(DataFeatureMouseOutEvent, value); }
        }

        /// <summary>
        /// フィーチャーにマウスイベントが発生したときに発生するイベントです。
        /// </summary>
        public event MapDataFeatureMouseEventHandler DataFeatureMouseOver
        {
            add { AddHandler(DataFeatureMouseOverEvent, value); }
            remove { RemoveHandler(DataFeatureMouseOverEvent, value); }
        }

        /// <summary>
        /// フィーチャーにマウスイベントが発生したときに発生するイベントです。
        /// </summary>
        public event MapDataFeatureMouseEventHandler DataFeatureMouseUp
        {
            // Each of the ninety-nine events here forwards to AddHandler or RemoveHandler in the
            // same way. Changing how handlers register, for example to receive handled events,
            // means editing every accessor or calling AddHandler directly with the identifier.
            add { AddHandler(DataFeatureMouseUpEvent, value); }
            remove { RemoveHandler(DataFeatureMouseUpEvent, value); }
        }
    }
}
