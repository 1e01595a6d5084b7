/*
 * Keeps the local list of polylines for one polyline layer and mirrors each change to the map view
 * as a formatted command string. Each public method first calls the layer's collectionReadyAction.
 * It then hands off to an internal Do method that sends the command through the layer's gMapView
 * and, once that completes, updates the local Polyline objects. A polyline's position in the list
 * is also the id passed in every per-polyline command. Display changes resolve the settings for
 * the polyline's current mode, falling back to the layer's defaults, and pick an arrow, solid or
 * dashed command from the style.
 */
using System.Collections.Generic;
using System.Threading.Tasks;
using Calvobex.GoogleMap.DisplaySettings;
using Calvobex.GoogleMap.DisplaySettings.Styles;
using Calvobex.GoogleMap.Exceptions;
using Calvobex.GoogleMap.FeatureLayers;
using Calvobex.GoogleMap.CalvobexData;
using Calvobex.GoogleMap.GeoData;

namespace Calvobex.GoogleMap.Features.Collections
{
    public sealed class PolylineCollection
    {
        /// <summary>
        /// The owning layer. It supplies the id used as {0} in every command, the gMapView that
        /// runs commands, the readiness check, and the defaults and flags given to each added
        /// polyline.
        /// </summary>
        internal PolylineLayer layer { get; private set; }

        /// <summary>
        /// The local list, kept in the order polylines were added. A polyline's list index is the
        /// id sent to the map, so removing one moves every later polyline down by one index.
        /// </summary>
        internal List<Polyline> polylines { get; private set; }

        internal PolylineCollection(PolylineLayer layer)
        {
            this.layer = layer;
            this.polylines = new List<Polyline>();
        }

        /// <summary>
        /// This is the same index the Set and Remove methods take; an index out of range throws
        /// from the List indexer.
        /// </summary>
        public Polyline this[int i] => this.polylines[i];

        public int Count => this.polylines.Count;

        /// <summary>
        /// Uses whatever display settings and mode the polyline already holds.
        /// </summary>
        public async Task AddAsync(Polyline polyline)
        {
            // Runs before any map command, as in every public method here.
            this.layer.collectionReadyAction();
            await this.DoAddPolylineAsync(polyline);
        }

        public async Task AddAsync(Polyline polyline, EFeatureDisplayMode displayMode,
                                                      PolylineDisplaySettings displaySettings,
                                                      PolylineDisplaySettings highlightDisplaySettings)
        {
            this.layer.collectionReadyAction();
            // Both settings are stored before the mode is set and the add is sent.
            // DoAddPolylineAsync then resolves the settings for displayMode from these rather than
            // from the layer defaults, unless the one for that mode comes back null.
            polyline.SetDisplaySettings(EFeatureDisplayMode.Normal, displaySettings);
            polyline.SetDisplaySettings(EFeatureDisplayMode.Highlighted, highlightDisplaySettings);
            polyline.DisplayMode = displayMode;
            await DoAddPolylineAsync(polyline);
        }

        /// <summary>
        /// Stores the settings for the given mode but resends those of the polyline's current mode.
        /// For example, setting Highlighted on a polyline shown in Normal stores the new settings
        /// and sends the Normal ones again; they appear only after SetDisplayModeAsync switches to
        /// Highlighted.
        /// </summary>
        public async Task SetDisplaySettingsAsync(int polylineIndex, EFeatureDisplayMode displayMode, PolylineDisplaySettings displaySettings)
        {
            this.layer.collectionReadyAction();
            await this.DoSetDisplaySettingsAsync(polylineIndex, displayMode, displaySettings);
        }

        internal async Task DoSetDisplaySettingsAsync(int polylineId, EFeatureDisplayMode displayMode, PolylineDisplaySettings displaySettings)
        {
            this.polylines[polylineId].SetDisplaySettings(displayMode, displaySettings);
            await this.SendDisplaySettingsAsync(polylineId);
        }

        public async Task SetDisplayModeAsync(int polylineIndex, EFeatureDisplayMode displayMode)
        {
            this.layer.collectionReadyAction();
            // The mode is changed locally first so that SendDisplaySettingsAsync resolves the
            // settings for the new mode.
            this.polylines[polylineIndex].DisplayMode = displayMode;

            await this.SendDisplaySettingsAsync(polylineIndex);
        }

        public async Task SetPathAsync(int polylineIndex, Path path)
        {
            this.layer.collectionReadyAction();
            await DoSetPathAsync(polylineIndex, path);
        }

        public async Task RemoveAsync(int polylineIndex)
        {
            this.layer.collectionReadyAction();
            await this.DoRemoveAsync(polylineIndex);
        }

        public async Task RemoveAllAsync()
        {
            this.layer.collectionReadyAction();
            await this.DoRemoveAllAsync();
        }

        public async Task SetInspectableAsync(int polylineIndex, bool inspectable)
        {
            this.layer.collectionReadyAction();
            await DoSetInspectableAsync(polylineIndex, inspectable);
        }

        public async Task SetClickableAsync(int polylineIndex, bool clickable)
        {
            this.layer.collectionReadyAction();
            await DoSetClickableAsync(polylineIndex, clickable);
        }

        public async Task SetDoubleClickableAsync(int polylineIndex, bool doubleClickable)
        {
            this.layer.collectionReadyAction();
            await DoSetDoubleClickableAsync(polylineIndex, doubleClickable);
        }

        public async Task SetVisibleAsync(int polylineIndex, bool visible)
        {
            this.layer.collectionReadyAction();
            await DoSetVisibleAsync(polylineIndex, visible);
        }

        public async Task SetZIndexAsync(int polylineIndex, int zIndex)
        {
            this.layer.collectionReadyAction();
            // Negative values are dropped with no error and no map call: -1 returns here, while 0
            // is sent.
            if (zIndex < 0)
            {
                return;
            }

            await DoSetZIndexAsync(polylineIndex, zIndex);
        }

        public async Task SetDraggableAsync(int polylineIndex, bool draggable)
        {
            this.layer.collectionReadyAction();
            await DoSetDraggableAsync(polylineIndex, draggable);
        }

        public async Task SetEditableAsync(int polylineIndex, bool editable)
        {
            this.layer.collectionReadyAction();
            await DoSetEditableAsync(polylineIndex, editable);
        }

        internal async Task DoAddPolylineAsync(Polyline polyline)
        {
            // Settings stored on the polyline for its current mode take priority; the layer
            // default for that mode is used only when none are stored.
            var displaySettings = polyline.GetDisplaySettings(polyline.DisplayMode) ??
                        (PolylineDisplaySettings)this.layer.GetDefaultDisplaySettings(polyline.DisplayMode);

            ArrowStyle arrowStyle = displaySettings.Style as ArrowStyle;
            LineStyle lineStyle = displaySettings.Style as LineStyle;

            // Only ArrowStyle and LineStyle are accepted. Any other style, or a null Style, throws
            // before anything reaches the map or the list.
            if (arrowStyle == null && lineStyle == null)
            {
                throw new System.Exception("Unsupported line style sent to gmap api wpf.");
            }

            // The path is turned into a string once and sent quoted as {1} in the add commands.
            var path = polyline.Path.ConvertToString();

            // The layer-wide values overwrite whatever the polyline carried, so flags set on it
            // before adding are not kept. To change them per polyline, use the Set methods after
            // adding.
            polyline.Inspectable = this.layer.GetInspectable();
            polyline.Clickable = this.layer.GetClickable();
            polyline.DoubleClickable = this.layer.GetDoubleClickable();
            polyline.Visible = this.layer.GetVisible();
            polyline.ZIndex = this.layer.GetZIndex();
            polyline.Draggable = this.layer.GetDraggable();
            polyline.Editable = this.layer.GetEditable();

            var strokeColor = displaySettings.StrokeColor;
            var colorString = strokeColor.ToCssColorString();

            if (arrowStyle != null)
            {
                // Placeholders: {0} is the layer id, {1} the path string, {2} the arrow type as an
                // int, {3} the CSS color, {4} the opacity and {5} the weight. {6} to {12} are the
                // seven flags in the order they are assigned above.
                var command = "{0}.Add('{1}', '{2}', '{3}'," +
                                        "{4}, {5}," +
                                        "{6}, {7}, {8}," +
                                        "{9}, {10}, {11}, {12})";

                await this.layer.gMapView.ExecGMapCommandAsync(command, this.layer.Id, path, (int)arrowStyle.Type, colorString,
                                        displaySettings.StrokeOpacity, displaySettings.StrokeWeight,
                                        polyline.Inspectable, polyline.Clickable, polyline.DoubleClickable,
                                        polyline.Visible, polyline.ZIndex, polyline.Draggable, polyline.Editable);
            }
            else if (lineStyle.Type == GMapLine.Type)
            {
                // A LineStyle whose Type equals GMapLine.Type takes this solid command, and every
                // other LineStyle falls through to the dashed one. Both use the arrow placeholders
                // without the arrow type, so the color moves to {2}.
                var command = "{0}.AddWithLine('{1}', '{2}'," +
                                       "{3}, {4}," +
                                       "{5}, {6}, {7}," +
                                       "{8}, {9}, {10}, {11})";

                await this.layer.gMapView.ExecGMapCommandAsync(command, this.layer.Id, path, colorString,
                                       displaySettings.StrokeOpacity, displaySettings.StrokeWeight,
                                       polyline.Inspectable, polyline.Clickable, polyline.DoubleClickable,
                                       polyline.Visible, polyline.ZIndex, polyline.Draggable, polyline.Editable);
            }
            else
            {
                var command = "{0}.AddWithDashedLine('{1}', '{2}'," +
                                       "{3}, {4}," +
                                       "{5}, {6}, {7}," +
                                       "{8}, {9}, {10}, {11})";

                await this.layer.gMapView.ExecGMapCommandAsync(command, this.layer.Id, path, colorString,
                                       displaySettings.StrokeOpacity, displaySettings.StrokeWeight,
                                       polyline.Inspectable, polyline.Clickable, polyline.DoubleClickable,
                                       polyline.Visible, polyline.ZIndex, polyline.Draggable, polyline.Editable);
            }

            // The polyline is appended only after the command completes, so its index is the
            // previous Count: with two polylines present, the new one becomes index 2. If the
            // command throws, the list is left unchanged.
            this.polylines.Add(polyline);
        }

        internal async Task DoSetInspectableAsync(int polylineId, bool inspectable)
        {
            // Like the other single-flag setters below, this awaits the command first and writes
            // the local flag only afterwards. If the command throws, the local value stays as it
            // was.
            var command = "{0}.SetInspectable('{1}', {2})";
            await this.layer.gMapView.ExecGMapCommandAsync(command, this.layer.Id, polylineId, inspectable);
            this.polylines[polylineId].Inspectable = inspectable;
        }

        internal async Task DoSetClickableAsync(int polylineId, bool clickable)
        {
            var command = "{0}.SetClickable('{1}', {2})";
            await this.layer.gMapView.ExecGMapCommandAsync(command, this.layer.Id, polylineId, clickable);
            this.polylines[polylineId].Clickable = clickable;
        }

        internal async Task DoSetDoubleClickableAsync(int polylineId, bool doubleClickable)
        {
            var command = "{0}.SetDoubleClickable('{1}', {2})";
            await this.layer.gMapView.ExecGMapCommandAsync(command, this.layer.Id, polylineId, doubleClickable);
            this.polylines[polylineId].DoubleClickable = doubleClickable;
        }

        internal async Task DoSetVisibleAsync(int polylineId, bool visible)
        {
            var command = "{0}.SetVisible('{1}', {2})";
            await this.layer.gMapView.ExecGMapCommandAsync(command, this.layer.Id, polylineId, visible);
            this.polylines[polylineId].Visible = visible;
        }

        internal async Task DoSetZIndexAsync(int polylineId, int zIndex)
        {
            var command = "{0}.SetZIndex('{1}', {2})";
            // No range check happens here; the negative-value filter exists only in
            // SetZIndexAsync.
            await this.layer.gMapView.ExecGMapCommandAsync(command, this.layer.Id, polylineId, zIndex);
            this.polylines[polylineId].ZIndex = zIndex;
        }

        internal async Task DoSetDraggableAsync(int polylineId, bool draggable)
        {
            var command = "{0}.SetDraggable('{1}', {2})";
            await this.layer.gMapView.ExecGMapCommandAsync(command, this.layer.Id, polylineId, draggable);
            this.polylines[polylineId].Draggable = draggable;
        }

        internal async Task DoSetEditableAsync(int polylineId, bool editable)
        {
            string command = "{0}.SetEditable('{1}', {2})";
            await this.layer.gMapView.ExecGMapCommandAsync(command, this.layer.Id, polylineId, editable);
            this.polylines[polylineId].Editable = editable;
        }

        internal async Task DoSetPathAsync(int polylineId, Path path)
        {
            // The map receives the string form, while the local polyline keeps the Path object
            // itself.
            var pathString = path.ConvertToString();
            var command = "{0}.SetPath('{1}', '{2}')";
            await this.layer.gMapView.ExecGMapCommandAsync(command, this.layer.Id, polylineId, pathString);
            this.polylines[polylineId].Clear();
            this.polylines[polylineId].Path = path;
        }

        internal async Task SendDisplaySettingsAsync(int polylineId)
        {
            string command;

            // Reads the mode and settings already stored on the polyline, so callers must update
            // those before calling this.
            Polyline polyline = this.polylines[polylineId];
            PolylineDisplaySettings displaySettings = polyline.GetDisplaySettings(polyline.DisplayMode) ??
                        (PolylineDisplaySettings)this.layer.GetDefaultDisplaySettings(polyline.DisplayMode);

            ArrowStyle arrowStyle = displaySettings.Style as ArrowStyle;
            LineStyle lineStyle = displaySettings.Style as LineStyle;

            if (arrowStyle == null && lineStyle == null)
            {
                throw new System.Exception("Unsupported line style sent to gmap api wpf");
            }

            CalvobexColor strokeColor = displaySettings.StrokeColor;
            string colorString = strokeColor.ToCssColorString();

            if (arrowStyle != null)
            {
                // Here {1} is the polyline index, {2} the arrow type as an int and {3} the CSS
                // color. The solid and dashed forms drop the arrow type and move the color to {2}.
                command = "{0}.SetArrowDisplaySettings" +
                            "('{1}', {2}, '{3}', " +
                            "{4}, {5})";

                await this.layer.gMapView.ExecGMapCommandAsync(command, this.layer.Id, polylineId, (int)arrowStyle.Type, colorString,
                            displaySettings.StrokeOpacity, displaySettings.StrokeWeight);
            }
            else if (lineStyle.Type == GMapLine.Type)
            {
                command = "{0}.SetDisplaySettings" +
                            "('{1}', '{2}', " +
                            "{3}, {4})";

                await this.layer.gMapView.ExecGMapCommandAsync(command, this.layer.Id, polylineId, colorString,
                            displaySettings.StrokeOpacity, displaySettings.StrokeWeight);
            }
            else
            {
                command = "{0}.SetDashedDisplaySettings" +
                            "('{1}', '{2}', " +
                            "{3}, {4})";

                await this.layer.gMapView.ExecGMapCommandAsync(command, this.layer.Id, polylineId, colorString,
                            displaySettings.StrokeOpacity, displaySettings.StrokeWeight);
            }
        }

        internal async Task DoRemoveAsync(int polylineId)
        {
            // The index is sent unquoted here, unlike the quoted '{1}' used by the setters.
            var command = "{0}.Remove({1})";
            await this.layer.gMapView.ExecGMapCommandAsync(command, this.layer.Id, polylineId);
            this.polylines[polylineId].Clear();
            // RemoveAt moves later polylines down. For example, removing index 1 of three makes
            // the former index 2 become index 1 for every later call.
            this.polylines.RemoveAt(polylineId);
        }

        internal async Task DoRemoveAllAsync()
        {
            // A single layer-wide command takes the place of one Remove per polyline. Each local
            // polyline is cleared before the list itself is emptied.
            var command = "{0}.Clear()";
            await this.layer.gMapView.ExecGMapCommandAsync(command, this.layer.Id);
            foreach (var item in this.polylines)
            {
                item.Clear();
            }
            this.polylines.Clear();
        }
    }
}
