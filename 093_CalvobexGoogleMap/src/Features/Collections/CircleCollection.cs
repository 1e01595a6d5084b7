/*
 * Keeps the circles of one circle layer in a list and mirrors each change into the map page by
 * calling script functions under calvobex.MapCircleCollection, passing the layer's Id and the
 * circle's list index. Each public method first calls Layer.Initialize and then hands off to an
 * internal Core method. Core methods await the script call first and only then change the local
 * Circle or the list. Display settings are chosen by the circle's current display mode, and the
 * layer's settings for that mode are used when the circle has none. Adding a circle copies the
 * layer's interaction and visibility flags onto it.
 */
using Calvobex.GoogleMap.DisplaySettings;
using Calvobex.GoogleMap.Exceptions;
using Calvobex.GoogleMap.Features.Collections.MarkerCollections;
using Calvobex.GoogleMap.FeatureLayers;
using System;
using System.Collections.Generic;
using System.Threading.Tasks;

namespace Calvobex.GoogleMap.Features.Collections
{
    /// <summary>The class that implements the collection of circles for the map viewer.</summary>
    /// <since-version>13.0.0</since-version>
    public sealed class CircleCollection
    {
        #region ObservableProperties

        /// <summary>
        /// Backing field for Layer; the private setter is only called from the constructor, so the
        /// parent layer is fixed for the life of the collection.
        /// </summary>
        private CircleLayer layer;

        /// <summary>The parent layer of this circle collection.</summary>
        /// <since-version>13.0.0</since-version>
        internal CircleLayer Layer
        {
            get => layer;
            private set
            {
                layer = value;
            }
        }

        #endregion ObservableProperties

        /// <summary>
        /// A circle's position in this list is the circleIndex that the Core methods send to the
        /// script functions for that circle.
        /// </summary>
        private List<Circle> circles;

        /// <summary>The storage container for the circles.</summary>
        /// <since-version>13.0.0</since-version>
        internal List<Circle> Circles
        {
            get => circles;
            private set
            {
                circles = value;
            }
        }

        /// <summary>Initializes a new instance of the <see cref="CircleCollection" /> class.</summary>
        /// <param name="layer">The parent layer.</param>
        /// <since-version>13.0.0</since-version>
        internal CircleCollection(CircleLayer layer)
        {
            // The layer is stored without a null check; every public method dereferences it first
            // through Layer.Initialize.
            Layer = layer;
            Circles = new List<Circle>();
        }

        /// <summary>Gets a circle in the collection.</summary>
        /// <param name="i">The index of the circle in the collection.</param>
        /// <returns>A circle in the collection by the specified <paramref name="i"/>.</returns>
        /// <since-version>13.0.0</since-version>
        public Circle this[int i]
        { get => circles[i]; }

        /// <summary>Gets the number of circles in the collection.</summary>
        /// <value>The number of circles in the collection.</value>
        /// <since-version>13.0.0</since-version>
        public int Count
        { get => circles.Count; }

        /// <since-version>13.0.0</since-version>
        public async Task AddAsync(Circle circle)
        {
            // Every public method calls Initialize before any script call; the Core methods do not
            // call it themselves.
            Layer.Initialize();

            // Add a circle.
            await AddCoreAsync(circle);
        }

        /// <since-version>13.0.0</since-version>
        public async Task AddAsync(Circle circle, EFeatureDisplayMode displayMode, CircleDisplaySettings displaySettings, CircleDisplaySettings highlightDisplaySettings)
        {
            Layer.Initialize();

            // These values are written to the circle before AddCoreAsync reads them, so the
            // settings for displayMode are the ones drawn on add. Both the Normal and the
            // Highlight settings are stored whichever mode is chosen.
            circle.DisplayMode = displayMode;
            circle.SetDisplaySettingsInternal(EFeatureDisplayMode.Normal, displaySettings);
            circle.SetDisplaySettingsInternal(EFeatureDisplayMode.Highlight, highlightDisplaySettings);

            // Add a circle.
            await AddCoreAsync(circle);
        }

        /// <since-version>13.0.0</since-version>
        public async Task SetDisplaySettingsAsync(int circleIndex, EFeatureDisplayMode displayMode, CircleDisplaySettings displaySettings)
        {
            Layer.Initialize();
            // Set a display setting.
            await SetDisplaySettingsCoreAsync(circleIndex, displayMode, displaySettings);
        }

        /// <since-version>13.0.0</since-version>
        internal async Task SetDisplaySettingsCoreAsync(int circleIndex, EFeatureDisplayMode displayMode, CircleDisplaySettings displaySettings)
        {
            // The list indexer runs first, so an index outside 0..Count-1 throws
            // ArgumentOutOfRangeException before any script call. UpdateDisplaySettingsAsync then
            // sends the settings of the circle's current mode. For example, setting Highlight
            // settings on a circle shown in Normal mode resends its unchanged Normal settings.
            Circles[circleIndex].SetDisplaySettingsInternal(displayMode, displaySettings);

            // Set a display setting.
            await UpdateDisplaySettingsAsync(circleIndex);
        }

        /// <since-version>13.0.0</since-version>
        public async Task SetDisplayModeAsync(int circleIndex, EFeatureDisplayMode displayMode)
        {
            Layer.Initialize();

            // The mode is changed locally before the update, so UpdateDisplaySettingsAsync
            // resolves settings for the new mode. Switching from Normal to Highlight sends the
            // circle's Highlight settings, or the layer's Highlight settings if the circle has
            // none.
            Circles[circleIndex].DisplayMode = displayMode;

            // Set the mode to display a circle.
            await UpdateDisplaySettingsAsync(circleIndex);
        }

        /// <since-version>13.0.0</since-version>
        public async Task SetCenterAsync(int circleIndex, double lat, double lng)
        {
            Layer.Initialize();
            await SetCenterCoreAsync(circleIndex, lat, lng);
        }

        /// <since-version>13.0.0</since-version>
        public async Task SetRadiusAsync(int circleIndex, double radius)
        {
            Layer.Initialize();
            await SetRadiusCoreAsync(circleIndex, radius);
        }

        /// <since-version>13.0.0</since-version>
        public async Task RemoveAsync(int circleIndex)
        {
            Layer.Initialize();
            await RemoveCoreAsync(circleIndex);
        }

        /// <since-version>13.0.0</since-version>
        public async Task RemoveAllAsync()
        {
            Layer.Initialize();
            await RemoveAllCoreAsync();
        }

        /// <since-version>13.0.0</since-version>
        public async Task SetInspectableAsync(int circleIndex, bool inspectable)
        {
            Layer.Initialize();
            await SetInspectableCoreAsync(circleIndex, inspectable);
        }

        /// <since-version>13.0.0</since-version>
        public async Task SetClickableAsync(int circleIndex, bool clickable)
        {
            Layer.Initialize();
            await SetClickableCoreAsync(circleIndex, clickable);
        }

        /// <since-version>13.0.0</since-version>
        public async Task SetDoubleClickableAsync(int circleIndex, bool doubleClickable)
        {
            Layer.Initialize();
            await SetDoubleClickableCoreAsync(circleIndex, doubleClickable);
        }

        /// <since-version>13.0.0</since-version>
        public async Task SetVisibleAsync(int circleIndex, bool visible)
        {
            Layer.Initialize();
            await SetVisibleCoreAsync(circleIndex, visible);
        }

        /// <since-version>13.0.0</since-version>
        public async Task SetZIndexAsync(int circleIndex, int zIndex)
        {
            Layer.Initialize();

            // A negative value is ignored with no error and no script call, so a zIndex of -1
            // leaves the stored ZIndex as it was. Zero and any larger value go through.
            if (zIndex < 0)
            {
                return;
            }

            await SetZIndexCoreAsync(circleIndex, zIndex);
        }

        /// <since-version>13.0.0</since-version>
        public async Task SetDraggableAsync(int circleIndex, bool draggable)
        {
            Layer.Initialize();
            await SetDraggableCoreAsync(circleIndex, draggable);
        }

        /// <since-version>13.0.0</since-version>
        public async Task SetEditableAsync(int circleIndex, bool editable)
        {
            Layer.Initialize();
            await SetEditableCoreAsync(circleIndex, editable);
        }

        #region Service Methods

        /// <param name="circle">The circle to add.</param>
        /// <since-version>13.0.0</since-version>
        internal async Task AddCoreAsync(Circle circle)
        {
            // The circle's own settings for its current mode take precedence. If they are null,
            // the layer's settings for the same mode are cast to CircleDisplaySettings and used
            // instead.
            var ds = circle.GetDisplaySettings(circle.DisplayMode);

            if (ds == null)
            {
                ds = (CircleDisplaySettings)Layer.GetLayerDisplaySettings(circle.DisplayMode);
            }

            // The stroke color is converted to CSS first. The variable is then reused to hold the
            // fill color, so strokeColorCss and fillColorCss hold different colors.
            var fillColor = ds.StrokeColor;
            var strokeColorCss = fillColor.ToCssColorString();

            fillColor = ds.FillColor;
            var fillColorCss = fillColor.ToCssColorString();

            // The layer's current values overwrite any flags already set on the circle, so a
            // circle is always added with the layer's Inspectable, Clickable, DoubleClickable,
            // Visible, ZIndex, Draggable and Editable values.
            circle.Inspectable = Layer.GetInspectable();
            circle.Clickable = Layer.GetClickable();
            circle.DoubleClickable = Layer.GetDoubleClickable();
            circle.Visible = Layer.GetVisible();
            circle.ZIndex = Layer.GetZIndex();
            circle.Draggable = Layer.GetDraggable();
            circle.Editable = Layer.GetEditable();

            // The arguments are positional, so their order has to match the parameter order of the
            // add function. Center, radius and style come first, then the seven flags.
            await Layer.MapInstance.EvaluateScriptAsync("calvobex.MapCircleCollection.add",
                Layer.Id,
                circle.Center.Lat,
                circle.Center.Lng,
                circle.Radius,
                strokeColorCss,
                ds.StrokeOpacity,
                ds.StrokeWeight,
                fillColorCss,
                ds.FillOpacity,
                circle.Inspectable,
                circle.Clickable,
                circle.DoubleClickable,
                circle.Visible,
                circle.ZIndex,
                circle.Draggable,
                circle.Editable);

            // The circle is added to the list only after the script call completes, so its index
            // is the old Count. With two circles already present, the new circle is index 2.
            Circles.Add(circle);
        }

        internal async Task SetEditableCoreAsync(int circleIndex, bool editable)
        {
            // The script is awaited before the local property is set. If the call throws, the
            // assignment below is not reached and the circle keeps its old value. The other Core
            // setters follow the same order.
            await Layer.MapInstance.EvaluateScriptAsync("calvobex.MapCircleCollection.setEditable", Layer.Id, circleIndex, editable);

            Circles[circleIndex].Editable = editable;
        }

        internal async Task SetInspectableCoreAsync(int circleIndex, bool inspectable)
        {
            await Layer.MapInstance.EvaluateScriptAsync("calvobex.MapCircleCollection.setInspectable", Layer.Id, circleIndex, inspectable);

            Circles[circleIndex].Inspectable = inspectable;
        }

        internal async Task SetClickableCoreAsync(int circleIndex, bool clickable)
        {
            await Layer.MapInstance.EvaluateScriptAsync("calvobex.MapCircleCollection.setClickable", Layer.Id, circleIndex, clickable);

            Circles[circleIndex].Clickable = clickable;
        }

        internal async Task SetDoubleClickableCoreAsync(int circleIndex, bool doubleClickable)
        {
            await Layer.MapInstance.EvaluateScriptAsync("calvobex.MapCircleCollection.setDoubleClickable", Layer.Id, circleIndex, doubleClickable);

            Circles[circleIndex].DoubleClickable = doubleClickable;
        }

        internal async Task SetVisibleCoreAsync(int circleIndex, bool visible)
        {
            await Layer.MapInstance.EvaluateScriptAsync("calvobex.MapCircleCollection.setVisible", Layer.Id, circleIndex, visible);

            Circles[circleIndex].Visible = visible;
        }

        internal async Task SetZIndexCoreAsync(int circleIndex, int zIndex)
        {
            // The zIndex is not checked here; the rejection of negative values happens only in
            // SetZIndexAsync.
            await Layer.MapInstance.EvaluateScriptAsync("calvobex.MapCircleCollection.setZIndex", Layer.Id, circleIndex, zIndex);

            Circles[circleIndex].ZIndex = zIndex;
        }

        internal async Task SetDraggableCoreAsync(int circleIndex, bool draggable)
        {
            await Layer.MapInstance.EvaluateScriptAsync("calvobex.MapCircleCollection.setDraggable", Layer.Id, circleIndex, draggable);

            Circles[circleIndex].Draggable = draggable;
        }

        internal async Task SetCenterCoreAsync(int circleIndex, double lat, double lng)
        {
            // The script receives the index unchecked. An index outside the list is only caught by
            // the indexer below, after the call has been made.
            await Layer.MapInstance.EvaluateScriptAsync("calvobex.MapCircleCollection.setCenter", Layer.Id, circleIndex, lat, lng);

            // The existing Center object is changed in place, one coordinate at a time, rather
            // than being replaced.
            Circles[circleIndex].Center.Lat = lat;
            Circles[circleIndex].Center.Lng = lng;
        }

        internal async Task SetRadiusCoreAsync(int circleIndex, double radius)
        {
            // The radius is passed on and stored without any range check.
            await Layer.MapInstance.EvaluateScriptAsync("calvobex.MapCircleCollection.setRadius", Layer.Id, circleIndex, radius);

            Circles[circleIndex].Radius = radius;
        }

        internal async Task UpdateDisplaySettingsAsync(int circleIndex)
        {
            // Only the style values are sent here. The geometry and the flags are left to their
            // own setters.
            var circle = Circles[circleIndex];
            var ds = circle.GetDisplaySettings(circle.DisplayMode);

            if (ds == null)
            {
                ds = (CircleDisplaySettings)Layer.GetLayerDisplaySettings(circle.DisplayMode);
            }

            // Despite its name, fillColorCss holds the stroke color and is sent in the stroke
            // position. fillColorCss2 holds the fill color.
            var fillColor = ds.StrokeColor;
            var fillColorCss = fillColor.ToCssColorString();

            fillColor = ds.FillColor;
            var fillColorCss2 = fillColor.ToCssColorString();

            await Layer.MapInstance.EvaluateScriptAsync("calvobex.MapCircleCollection.setCircleDisplaySettings",
                Layer.Id,
                circleIndex,
                fillColorCss,
                ds.StrokeOpacity,
                ds.StrokeWeight,
                fillColorCss2,
                ds.FillOpacity);
        }

        /// <since-version>13.0.0</since-version>
        internal async Task RemoveCoreAsync(int circleIndex)
        {
            // The script call is made before RemoveAt, so it sees the index as it was before the
            // local list shifts.
            await Layer.MapInstance.EvaluateScriptAsync("calvobex.MapCircleCollection.remove", Layer.Id, circleIndex);

            // RemoveAt shifts every later circle down by one. Removing index 1 of three circles
            // makes the former index 2 become index 1, so any index a caller held for a later
            // circle now points one place further on.
            Circles.RemoveAt(circleIndex);
        }

        /// <since-version>13.0.0</since-version>
        internal async Task RemoveAllCoreAsync()
        {
            // One script call removes the whole layer's circles. The local list is cleared only
            // after it completes.
            await Layer.MapInstance.EvaluateScriptAsync("calvobex.MapCircleCollection.removeAll", Layer.Id);

            Circles.Clear();
        }

        #endregion Service Methods
    }
}
