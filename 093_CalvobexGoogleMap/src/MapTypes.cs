// Enums of the map control that its files use and no file declared;
// member names as the files use them.
namespace Calvobex.GoogleMap
{
    /// <summary>
    /// Roadmap and roadmap are one value, 0, so either name gives the same member.
    /// GoogleMapHelper.InnerMapTypeIdFromString parses case-insensitively, so "satellite" gives
    /// Satellite, and text matching no name throws ArgumentException.
    /// </summary>
    public enum EMapTypeId { Roadmap, Satellite, Hybrid, Terrain, roadmap = Roadmap }
    public enum EMouseButtonType { Left, Right, Middle }
    public enum EGeocoderRequestType { Address, Location, PlaceId }
    /// <summary>
    /// Values follow declaration order from 0, so OK is 0 and ERROR is 6. Adding a member anywhere
    /// but the end shifts the values after it.
    /// </summary>
    public enum EGeocoderStatus { OK, ZERO_RESULTS, OVER_QUERY_LIMIT, REQUEST_DENIED, INVALID_REQUEST, UNKNOWN_ERROR, ERROR }
    public enum EGeocoderLocationType { ROOFTOP, RANGE_INTERPOLATED, GEOMETRIC_CENTER, APPROXIMATE }
    public enum ETravelMode { Driving, Walking, Bicycling, Transit }
    public enum ETransitMode { Bus, Rail, Subway, Train, Tram }
    public enum ETransitRoutePreference { LESS_WALKING, FEWER_TRANSFERS }
    public enum ETrafficModel { BestGuess, Optimistic, Pessimistic }
    public enum EUnitSystem { Metric, Imperial }
    /// <summary>
    /// Seventeen members, numbered 0 (Bus) to 16 (Trolleybus) in alphabetical order, so inserting a
    /// name in order renumbers the members after it.
    /// </summary>
    public enum EVehicleType { Bus, CableCar, CommuterTrain, Ferry, Funicular, GondolaLift, HeavyRail, HighSpeedTrain, IntercityBus, MetroRail, Monorail, Other, Rail, ShareTaxi, Subway, Tram, Trolleybus }
    public enum EDirectionsPlaceType { Location, PlaceId, Query }
    public enum EDirectionsStatus { OK, NOT_FOUND, ZERO_RESULTS, MAX_WAYPOINTS_EXCEEDED, INVALID_REQUEST, OVER_QUERY_LIMIT, REQUEST_DENIED, UNKNOWN_ERROR }
    public enum EElevationRequestType { Location, Path }
    public enum EElevationStatus { OK, INVALID_REQUEST, OVER_QUERY_LIMIT, REQUEST_DENIED, UNKNOWN_ERROR }
    public enum EPlaceRequestType { NearbySearch, TextSearch, FindPlaceFromQuery, PlaceDetails }
    public enum EPlacesServiceStatus { OK, ZERO_RESULTS, NOT_FOUND, OVER_QUERY_LIMIT, REQUEST_DENIED, INVALID_REQUEST, UNKNOWN_ERROR }
    public enum EPriceLevel { Free, Inexpensive, Moderate, Expensive, VeryExpensive }
    public enum EBusinessStatus { OPERATIONAL, CLOSED_TEMPORARILY, CLOSED_PERMANENTLY }
    public enum ERankBy { Prominence, Distance }
    /// <summary>
    /// eStatusMissing has no value of its own; it is Unknown, 0. OK takes the value after it, 1,
    /// which makes DocumentNotFound 2 and TimedOut 8.
    /// </summary>
    public enum EKmlLayerStatus { Unknown, eStatusMissing = Unknown, OK, DocumentNotFound, DocumentTooLarge, FetchError, InvalidDocument, InvalidRequest, LimitsExceeded, TimedOut }
    public enum EGeometryType { POINT, MULTIPOINT, LINESTRING, MULTILINESTRING, POLYGON, MULTIPOLYGON, GEOMETRYCOLLECTION }
    public enum ELineStyleType { Geodesic, Dashed }
    /// <summary>
    /// None is 0, the default, so a field of this type that was never set reads as None.
    /// </summary>
    public enum EArrowStyleType { None, Forward, Backward }
}

namespace Calvobex.GoogleMap.Cultures
{
    /// <summary>
    /// GmapAuthenticationParameters.Culture picks the member whose literal notation equals
    /// CultureName. FirstOrDefault returns 0 when none matches, so an unknown or null name silently
    /// becomes GERMAN_GERMANY.
    /// </summary>
    public enum ECultureType { GERMAN_GERMANY, ENGLISH_UNITED_STATES, ENGLISH_UNITED_KINGDOM, FRENCH_FRANCE, ITALIAN_ITALY, SPANISH_SPAIN, DUTCH_NETHERLANDS, POLISH_POLAND, TURKISH_TURKEY, CZECH_CZECH_REPUBLIC, KOREAN_KOREA, JAPANESE_JAPAN }
}

namespace Calvobex.GoogleMap.DisplaySettings
{
    /// <summary>
    /// The display modes, as slots of a feature's and a layer's settings: 0 the normal look (NotSet, Default, Standard),
    /// 1 the highlight look.
    /// </summary>
    public enum EFeatureDisplayMode { Normal = 0, NotSet = Normal, Default = Normal, Standard = Normal, Highlight = 1, Highlighted = Highlight,
        /// <summary>
        /// Every alias equals 0 or 1, so the enum has only two distinct values. A switch cannot
        /// have both case Normal and case Default, because they are the same constant.
        /// </summary>
        Original = Normal, NonHighlighted = Normal, Display = Normal, Overview = Normal, DefaultDisplaySettings = Normal, HighlightDisplaySettings = Highlight }
}

namespace Calvobex.GoogleMap.Features.AdvancedMarkers
{
    /// <summary>
    /// Values are 0, 1 and 2 in declaration order, so Required is the default.
    /// </summary>
    public enum ECollisionBehavior { Required, RequiredAndHidesOptional, OptionalAndHidesLowerPriority }
}

namespace Calvobex.GoogleMap.FeatureLayers
{
    /// <summary>The layer kinds; each has the names its layer and the layer collection use for it.</summary>
    public enum EFeatureLayerType
    {
        /// <summary>
        /// The twelve layer kinds are numbered 0 to 11, from HeatmapLayer (0) to GlyphPinLayer
        /// (11).
        /// </summary>
        HeatmapLayer, PolylineLayer, PolygonLayer, CircleLayer, RectangleLayer, IconLayer, BubblePinLayer, FoamPinLayer, BallPinLayer,
        AdvancedPinLayer, SvgPinLayer, GlyphPinLayer,
        /// <summary>
        /// These short names add no kinds; for example BallPin is BallPinLayer, 8. PolygonLayer,
        /// BubblePinLayer, AdvancedPinLayer and SvgPinLayer have no short name.
        /// </summary>
        Heatmap = HeatmapLayer, Polyline = PolylineLayer, Circle = CircleLayer, Rectangle = RectangleLayer, IconMarkers = IconLayer,
        PointMarkerLayerFoamPin = FoamPinLayer, BallPin = BallPinLayer, GlyphPin = GlyphPinLayer
    }
}

namespace Calvobex.GoogleMap.DisplaySettings.Styles
{
    /// <summary>A line's style (LineStyle, ArrowStyle).</summary>
    public interface IStyle { }
}
