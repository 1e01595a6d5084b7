/*
 * Keeps a list of polygons in step with the map page. Each method runs a named script function
 * through the layer's WebView, passing the layer id and, for an existing polygon, its position in
 * Polygons, then updates the matching Polygon object. Because polygons are addressed by list
 * index, that index is the only link between a list entry and its map shape. Removing one with
 * RemoveAt shifts every later index down by one. Display settings are looked up for the polygon's
 * current display mode and fall back to the layer's default for that mode when the polygon has
 * none.
 */
using Calvobex.GoogleMap.DisplaySettings;
using Calvobex.GoogleMap.CalvobexData;
using Calvobex.GoogleMap.GeoData;
using System.Collections.Generic;
using System.Threading.Tasks;
using Calvobex.GoogleMap.Exceptions;

namespace Calvobex.GoogleMap.Features.Collections
{
    public sealed partial class PolygonCollection
    {
        /// <summary>
        /// Resolves the style, copies the layer's flags onto the polygon, draws it, and only then
        /// appends it. If the script call throws, the list is left unchanged. On success the new
        /// polygon's index equals the Count before the call, e.g. 3 when three polygons were
        /// already present.
        /// </summary>
        internal async Task AddPolygonToCollectionAndTheMapAsync(Polygon polygon)
        {
            // A null result means no settings were stored for the current mode, so the layer's
            // default for that same mode is used and cast to the polygon settings type.
            PolygonDisplaySettings displaySettings = polygon.GetDisplaySettings(polygon.DisplayMode);

            if (displaySettings == null)
                displaySettings = (PolygonDisplaySettings)PolygonLayer.GetDefaultDisplaySettings(polygon.DisplayMode);

            // The whole path list is serialized into one string so the shape travels as a single
            // script argument.
            string customPath = Utilities.ConvertPathListToString(polygon.Paths);

            CalvobexColor strokeColor = displaySettings.StrokeColor;
            CalvobexColor fillColor = displaySettings.FillColor;

            // take over the layer's settings:
            polygon.Inspectable = PolygonLayer.GetInspectable();
            // These assignments, together with Inspectable just above, overwrite whatever flags
            // the caller set on the polygon. Per-polygon values can only differ from the layer's
            // after adding, through the Set methods below.
            polygon.Clickable = PolygonLayer.GetClickable();
            polygon.DoubleClickable = PolygonLayer.GetDoubleClickable();
            polygon.Visible = PolygonLayer.GetVisible();
            polygon.ZIndex = PolygonLayer.GetZIndex();
            polygon.Draggable = PolygonLayer.GetDraggable();
            polygon.Editable = PolygonLayer.GetEditable();

            // Arguments are positional, so their order must match the parameter list of the script
            // function being called.
            await PolygonLayer.WebView
                .ExecuteScriptFunctionAsync(
                           HtmlFunction.AddPolygon_Function,
                           PolygonLayer.Id,
                           customPath,
                           strokeColor.ToCssColorString(),
                           displaySettings.StrokeOpacity,
                           displaySettings.StrokeWeight,
                           fillColor.ToCssColorString(),
                           displaySettings.FillOpacity,
                           polygon.Inspectable,
                           polygon.Clickable,
                           polygon.DoubleClickable,
                           polygon.Visible,
                           polygon.ZIndex,
                           polygon.Draggable,
                           polygon.Editable);

            Polygons.Add(polygon);
        }

        /// <summary>
        /// Each setter updates the map first and the list second. An out-of-range index therefore
        /// reaches the script before the list indexer throws ArgumentOutOfRangeException.
        /// </summary>
        internal async Task SetPolygonInspectableAndApplyIfPolygonOnTheMap(int polygonIndex, bool inspectable)
        {
            // update map:
            await PolygonLayer.WebView.ExecuteScriptFunctionAsync(
                       HtmlFunction.SetPolygonInspectable_Function,
                       PolygonLayer.Id,
                       polygonIndex,
                       inspectable);

            // update polygon in list object:
            Polygons[polygonIndex].Inspectable = inspectable;
        }

        internal async Task SetPolygonClickableAndApplyIfPolygonOnTheMap(int polygonIndex, bool clickable)
        {
            // update map:
            await PolygonLayer.WebView.ExecuteScriptFunctionAsync(
                       HtmlFunction.SetPolygonClickable_Function,
                       PolygonLayer.Id,
                       polygonIndex,
                       clickable);

            // update polygon in list object:
            Polygons[polygonIndex].Clickable = clickable;
        }

        internal async Task SetPolygonDoubleClickableAndApplyIfPolygonOnTheMap(int polygonIndex, bool doubleClickable)
        {
            // update map:
            await PolygonLayer.WebView.ExecuteScriptFunctionAsync(
                       HtmlFunction.SetPolygonDoubleClickable_Function,
                       PolygonLayer.Id,
                       polygonIndex,
                       doubleClickable);

            // update polygon in list object:
            Polygons[polygonIndex].DoubleClickable = doubleClickable;
        }

        internal  async Task SetPolygonVisibleAndApplyIfPolygonOnTheMap(int polygonIndex, bool visible)
        {
            // update map:
            await PolygonLayer.WebView.ExecuteScriptFunctionAsync(
                       HtmlFunction.SetPolygonVisible_Function,
                       PolygonLayer.Id,
                       polygonIndex,
                       visible);

            // update polygon in list object:
            Polygons[polygonIndex].Visible = visible;
        }

        /// <summary>
        /// Accepts any integer. Negative values are filtered out only by the public SetZIndexAsync
        /// caller.
        /// </summary>
        internal async Task SetPolygonZIndexAndApplyIfPolygonOnTheMap(int polygonIndex, int zIndex)
        {
            // update map:
            await PolygonLayer.WebView.ExecuteScriptFunctionAsync(
                       HtmlFunction.SetPolygonZIndex_Function,
                       PolygonLayer.Id,
                       polygonIndex,
                       zIndex);

            // update polygon in list object:
            Polygons[polygonIndex].ZIndex = zIndex;
        }

        internal async Task SetPolygonDraggableAndApplyIfPolygonOnTheMap(int polygonIndex, bool draggable)
        {
            // update map:
            await PolygonLayer.WebView.ExecuteScriptFunctionAsync(
                       HtmlFunction.SetPolygonDraggable_Function,
                       PolygonLayer.Id,
                       polygonIndex,
                       draggable);

            // update polygon in list object:
            Polygons[polygonIndex].Draggable = draggable;
        }

        internal async Task SetPolygonEditableAndApplyIfPolygonOnTheMap(int polygonIndex, bool editable)
        {
            // update map:
            await PolygonLayer.WebView.ExecuteScriptFunctionAsync(
                       HtmlFunction.SetPolygonEditable_Function,
                       PolygonLayer.Id,
                       polygonIndex,
                       editable);

            // update polygon in list object:
            Polygons[polygonIndex].Editable = editable;
        }

        /// <summary>
        /// Unlike the flag setters, the list is updated before the map because
        /// UpdatePolygonDisplaySettingsOnTheMapAsync reads the settings back from the list. Setting
        /// a mode other than the current one still triggers a script call, but the script receives
        /// the current mode's unchanged style.
        /// </summary>
        internal async Task SetPolygonDisplaySettingsAndApplyIfPolygonOnTheMap(
            int polygonIndex,
            EFeatureDisplayMode displayMode,
            PolygonDisplaySettings displaySettings)
        {
            // update polygon in list object:
            Polygons[polygonIndex].SetDisplaySettings(displayMode, displaySettings);

            // update map:
            await UpdatePolygonDisplaySettingsOnTheMapAsync(polygonIndex);
        }

        /// <summary>
        /// Sends only the style values, leaving flags and paths on the map as they are. Example: a
        /// polygon in Highlight mode with no highlight settings of its own gets the layer's
        /// Highlight default, the same fallback used when adding.
        /// </summary>
        internal async Task UpdatePolygonDisplaySettingsOnTheMapAsync(int polygonIndex)
        {
            Polygon polygon = Polygons[polygonIndex];

            PolygonDisplaySettings displaySettings = polygon.GetDisplaySettings(polygon.DisplayMode);

            if (displaySettings == null)
                displaySettings = (PolygonDisplaySettings)PolygonLayer.GetDefaultDisplaySettings(polygon.DisplayMode);

            CalvobexColor strokeColor = displaySettings.StrokeColor;
            CalvobexColor fillColor = displaySettings.FillColor;

            await PolygonLayer.WebView.ExecuteScriptFunctionAsync(
                       HtmlFunction.SetPolygonDisplaySettings_Function,
                       PolygonLayer.Id,
                       polygonIndex,
                       strokeColor.ToCssColorString(),
                       displaySettings.StrokeOpacity,
                       displaySettings.StrokeWeight,
                       fillColor.ToCssColorString(),
                       displaySettings.FillOpacity);
        }

        internal async Task SetPolygonPathsAndApplyIfPolygonIsOnTheMap(
            int polygonIndex,
            List<Path> paths)
        {
            // Uses the same serializer as adding, so new and replaced shapes reach the script in
            // one format.
            string customPath
                = Utilities.ConvertPathListToString(paths);

            // update map:
            await PolygonLayer.WebView.ExecuteScriptFunctionAsync(
                HtmlFunction.SetPolygonPaths_Function,
                PolygonLayer.Id,
                polygonIndex,
                customPath);

            // update polygon in list object:
            Polygons[polygonIndex].Clear();
            // The polygon is cleared first, and the list it receives is then stored as its new
            // Paths.
            Polygons[polygonIndex].Paths = paths;
        }

        /// <summary>
        /// The script removes the shape at this index before the list entry is removed, so both
        /// still refer to the same polygon when the call is made.
        /// </summary>
        internal async Task RemovePolygonFromCollectionAndTheMapAsync(int polygonIndex)
        {
            // update map:
            await PolygonLayer.WebView.ExecuteScriptFunctionAsync(
                HtmlFunction.RemovePolygon_Function,
                PolygonLayer.Id,
                polygonIndex);

            // update polygon layer in list object:
            Polygons[polygonIndex].Clear();
            // Later polygons move down by one. For example, with three polygons, removing index 1
            // makes the former index 2 become index 1.
            Polygons.RemoveAt(polygonIndex);
        }

        internal async Task RemoveAllPolygonsFromCollectionAndTheMapAsync()
        {
            // update map:
            await PolygonLayer.WebView.ExecuteScriptFunctionAsync(
                HtmlFunction.RemoveAllPolygons_Function,
                PolygonLayer.Id);

            // Each polygon is cleared before the list is emptied, so references held outside the
            // collection no longer keep their old paths.
            foreach (var boundingPolygon in Polygons)
                // remove all paths:
                boundingPolygon.Clear();

            // update polygon collections in list object:
            Polygons.Clear();
        }
    }
}
