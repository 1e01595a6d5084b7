/*
 * Keeps a local list of SVG pins in step with markers drawn on a map through named script calls.
 * Each public method first calls EnsureFeatureLayerCreated on the owning layer, then hands off to
 * an internal Impl method. That method sends the layer id, the pin's list position and the new
 * value to the script executor, and most of them then copy the value onto the local pin. The list
 * position is the only handle shared with the script side, so the list order and the order of the
 * script's markers must match. Changes to display mode or display settings go through
 * UpdateSvgPinAsync, which resends only the SVG text for the pin's current mode.
 */
using System;
using System.Collections.Generic;
using System.Threading.Tasks;

namespace Calvobex.GoogleMap.Features.Collections.AdvancedMarkerCollections
{
    /// <summary>
    /// A pin's position in SvgPins is the index passed in every per-pin script call, so adding and
    /// removing must change the list and the script side in the same order.
    /// </summary>
    public sealed class SvgPinCollection
    {
        /// <summary>
        /// Supplies the layer id, the script executor and the default values that new pins and
        /// missing display settings fall back to.
        /// </summary>
        internal FeatureLayers.AdvancedMarkerLayers.SvgPinLayer SvgPinLayer { get; private set; }
        /// <summary>
        /// A pin is appended only after its add script call completes, so a call that throws leaves
        /// no entry here.
        /// </summary>
        internal List<Features.AdvancedMarkers.SvgPin> SvgPins { get; private set; }

        internal SvgPinCollection(FeatureLayers.AdvancedMarkerLayers.SvgPinLayer svgPinLayer)
        {
            SvgPinLayer = svgPinLayer;
            SvgPins = new List<Features.AdvancedMarkers.SvgPin>();
        }

        /// <summary>
        /// Read-only access by position; an index outside 0..Count-1 throws
        /// ArgumentOutOfRangeException from the list.
        /// </summary>
        public Features.AdvancedMarkers.SvgPin this[int i]
        {
            get { return SvgPins[i]; }
        }

        public int Count => SvgPins.Count;

        /// <summary>
        /// Uses whatever DisplayMode and display settings the pin already carries; its behaviour
        /// flags are replaced by the layer's values in CreateSvgPinAsync.
        /// </summary>
        public async Task AddAsync(Features.AdvancedMarkers.SvgPin pin)
        {
            SvgPinLayer.EnsureFeatureLayerCreated();
            await CreateSvgPinAsync(pin);
        }

        /// <summary>
        /// Stores both the standard and the highlight settings before creation, so the marker is
        /// drawn with the set matching displayMode; with displayMode Highlight, the SVG text sent
        /// comes from highlightDisplaySettings.
        /// </summary>
        public async Task AddAsync(
            Features.AdvancedMarkers.SvgPin pin,
            DisplaySettings.EFeatureDisplayMode displayMode,
            DisplaySettings.AdvancedMarkers.SvgPinDisplaySettings displaySettings,
            DisplaySettings.AdvancedMarkers.SvgPinDisplaySettings highlightDisplaySettings
        )
        {
            SvgPinLayer.EnsureFeatureLayerCreated();

            pin.DisplayMode = displayMode;
            pin.SetDisplaySettings(DisplaySettings.EFeatureDisplayMode.Standard, displaySettings);
            pin.SetDisplaySettings(DisplaySettings.EFeatureDisplayMode.Highlight, highlightDisplaySettings);

            await CreateSvgPinAsync(pin);
        }

        /// <summary>
        /// Stores the settings under the given mode and then resends the pin; if that mode is not
        /// the pin's current one, the resent SVG text is unchanged.
        /// </summary>
        public async Task SetDisplaySettingsAsync(
            int index,
            DisplaySettings.EFeatureDisplayMode displayMode,
            DisplaySettings.AdvancedMarkers.SvgPinDisplaySettings displaySettings
        )
        {
            SvgPinLayer.EnsureFeatureLayerCreated();
            await SetDisplaySettingsAsyncImpl(
                index,
                displayMode,
                displaySettings
            );
        }

        /// <summary>
        /// Switching the mode locally first matters: UpdateSvgPinAsync reads the new mode to pick
        /// which SVG text to send.
        /// </summary>
        public async Task SetDisplayModeAsync(
            int index,
            DisplaySettings.EFeatureDisplayMode displayMode
        )
        {
            SvgPinLayer.EnsureFeatureLayerCreated();

            // An out-of-range index throws here, before any script call is made.
            SvgPins[index].DisplayMode = displayMode;

            await UpdateSvgPinAsync(index);
        }

        public async Task SetDescriptionAsync(
            int index, string description)
        {
            SvgPinLayer.EnsureFeatureLayerCreated();
            await SetDescriptionAsyncImpl(
                index,
                description
            );
        }

        public async Task SetLocationAsync(
            int index,
            double lat,
            double lng
        )
        {
            SvgPinLayer.EnsureFeatureLayerCreated();
            await SetLocationAsyncImpl(
                index,
                lat,
                lng
            );
        }

        public async Task SetAltitudeAsync(
            int index,
            double altitude
        )
        {
            SvgPinLayer.EnsureFeatureLayerCreated();
            await SetAltitudeAsyncImpl(
                index,
                altitude
            );
        }

        public async Task SetCollisionBehaviorAsync(
            int index,
            Features.AdvancedMarkers.ECollisionBehavior collisionBehavior
        )
        {
            SvgPinLayer.EnsureFeatureLayerCreated();
            await SetCollisionBehaviorAsyncImpl(
                index,
                collisionBehavior
            );
        }

        public async Task RemoveAsync(int index)
        {
            SvgPinLayer.EnsureFeatureLayerCreated();
            await RemoveAsyncImpl(index);
        }

        public async Task RemoveAllAsync()
        {
            SvgPinLayer.EnsureFeatureLayerCreated();
            await RemoveAllAsyncImpl();
        }

        public async Task SetInspectableAsync(int index, bool inspectable)
        {
            SvgPinLayer.EnsureFeatureLayerCreated();
            await SetInspectableAsyncImpl(index, inspectable);
        }

        public async Task SetClickableAsync(int index, bool clickable)
        {
            SvgPinLayer.EnsureFeatureLayerCreated();
            await SetClickableAsyncImpl(index, clickable);
        }

        public async Task SetDoubleClickableAsync(int index, bool doubleClickable)
        {
            SvgPinLayer.EnsureFeatureLayerCreated();
            await SetDoubleClickableAsyncImpl(index, doubleClickable);
        }

        public async Task SetVisibleAsync(int index, bool visible)
        {
            SvgPinLayer.EnsureFeatureLayerCreated();
            await SetVisibleAsyncImpl(index, visible);
        }

        /// <summary>
        /// A negative zIndex is dropped without error, for example -1 returns with no script call
        /// and the pin keeps its old ZIndex, though the layer check above has already run.
        /// </summary>
        public async Task SetZIndexAsync(int index, int zIndex)
        {
            SvgPinLayer.EnsureFeatureLayerCreated();

            if (zIndex < 0) {
                return;
            }

            await SetZIndexAsyncImpl(index, zIndex);
        }

        public async Task SetDraggableAsync(int index, bool draggable)
        {
            SvgPinLayer.EnsureFeatureLayerCreated();
            await SetDraggableAsyncImpl(index, draggable);
        }

        public async Task SetShowDescriptionAsync(
            int index,
            bool showDescription
        )
        {
            SvgPinLayer.EnsureFeatureLayerCreated();
            await SetShowDescriptionAsyncImpl(
                index,
                showDescription
            );
        }

        /// <summary>
        /// Resolves the SVG text for the pin's current mode, overwrites the pin's flags with the
        /// layer's values, then sends everything in one positional call, so the array order must
        /// match what addAdvancedMarker expects.
        /// </summary>
        internal async Task CreateSvgPinAsync(Features.AdvancedMarkers.SvgPin svgPin)
        {
            var displaySettings = svgPin.GetDisplaySettings(svgPin.DisplayMode);

            // When the pin has no settings for its mode, the layer default is used; the cast
            // throws InvalidCastException if the layer returns another settings type.
            if (displaySettings == null) {
                displaySettings = (DisplaySettings.AdvancedMarkers.SvgPinDisplaySettings)SvgPinLayer.GetDefaultDisplaySettings(svgPin.DisplayMode);
            }

            // These assignments replace any flag values the caller set on the pin before adding
            // it; only the per-index setters can change them afterwards.
            svgPin.ShowDescription = SvgPinLayer.GetShowDescription();
            svgPin.Inspectable = SvgPinLayer.GetInspectable();
            svgPin.Clickable = SvgPinLayer.GetClickable();
            svgPin.DoubleClickable = SvgPinLayer.GetDoubleClickable();
            svgPin.Visible = SvgPinLayer.GetVisible();
            svgPin.ZIndex = SvgPinLayer.GetZIndex();
            svgPin.Draggable = SvgPinLayer.GetDraggable();

            // Enum values travel as their int value and null strings as empty strings, so the
            // script never receives null for these slots.
            await SvgPinLayer.ScriptExecutor.ExecuteScriptAsync(
                "addAdvancedMarker",
                new object[]
                {
                    SvgPinLayer.Id,
                    svgPin.Lat,
                    svgPin.Lng,
                    svgPin.Altitude,
                    (int)svgPin.CollisionBehavior,
                    StringsUtils.NullToEmpty(displaySettings.SvgText),
                    StringsUtils.NullToEmpty(svgPin.Description),
                    svgPin.ShowDescription,
                    svgPin.Inspectable,
                    svgPin.Clickable,
                    svgPin.DoubleClickable,
                    svgPin.Visible,
                    svgPin.ZIndex,
                    svgPin.Draggable
                }
            );

            // Appending after the await means the new pin's index equals Count as it was before
            // the call, matching the marker just added.
            SvgPins.Add(svgPin);
        }

        internal async Task SetDisplaySettingsAsyncImpl(
            int index,
            DisplaySettings.EFeatureDisplayMode displayMode,
            DisplaySettings.AdvancedMarkers.SvgPinDisplaySettings displaySettings
        )
        {
            // Repeats the layer check that the public wrapper already made; of the Impl methods,
            // only this one does so.
            SvgPinLayer.EnsureFeatureLayerCreated();

            SvgPins[index].SetDisplaySettings(
                displayMode,
                displaySettings
            );

            await UpdateSvgPinAsync(index);
        }

        internal async Task SetDescriptionAsyncImpl(
            int index, string description)
        {
            // Reading the pin first makes an out-of-range index throw before any state changes.
            var svgPin = SvgPins[index];

            // A null or empty description becomes the shared default text; the local pin changes
            // before the script call, so if the call throws, the local value is already updated.
            svgPin.Description = string.IsNullOrEmpty(description) ? Settings.SharedProperties.Default.DefaultEmptyMarkerDescription : description;

            await SvgPinLayer.ScriptExecutor.ExecuteScriptAsync(
                "setAdvancedMarkerDescription",
                new object[]
                {
                    SvgPinLayer.Id,
                    index,
                    StringsUtils.NullToEmpty(svgPin.Description)
                }
            );
        }

        internal async Task SetLocationAsyncImpl(
            int index,
            double lat,
            double lng
        )
        {
            // Local coordinates change only after the script call returns, so a failing call
            // leaves the old lat and lng in place.
            await SvgPinLayer.ScriptExecutor.ExecuteScriptAsync(
                "setAdvancedMarkerLocation",
                new object[]
                {
                    SvgPinLayer.Id,
                    index,
                    lat,
                    lng
                }
            );

            SvgPins[index].Lat = lat;
            SvgPins[index].Lng = lng;
        }

        /// <summary>
        /// Altitude is stored locally only after the script call completes.
        /// </summary>
        internal async Task SetAltitudeAsyncImpl(
            int index,
            double altitude
        )
        {
            await SvgPinLayer.ScriptExecutor.ExecuteScriptAsync(
                "setAdvancedMarkerAltitude",
                new object[]
                {
                    SvgPinLayer.Id,
                    index,
                    altitude
                }
            );

            SvgPins[index].Altitude = altitude;
        }

        /// <summary>
        /// The enum is sent as its int value and stored as the enum once the call returns.
        /// </summary>
        internal async Task SetCollisionBehaviorAsyncImpl(
            int index,
            Features.AdvancedMarkers.ECollisionBehavior collisionBehavior
        )
        {
            await SvgPinLayer.ScriptExecutor.ExecuteScriptAsync(
                "setAdvancedMarkerCollisionBehavior",
                new object[]
                {
                    SvgPinLayer.Id,
                    index,
                    (int)collisionBehavior
                }
            );

            SvgPins[index].CollisionBehavior = collisionBehavior;
        }

        /// <summary>
        /// The same index is sent to the script and then removed locally.
        /// </summary>
        internal async Task RemoveAsyncImpl(int index)
        {
            await SvgPinLayer.ScriptExecutor.ExecuteScriptAsync(
                "removeAdvancedMarker",
                new object[]
                {
                    SvgPinLayer.Id,
                    index
                }
            );

            // RemoveAt shifts later pins down by one: removing index 1 of three pins makes the old
            // index 2 become index 1, so later calls must use the new positions.
            SvgPins.RemoveAt(index);
        }

        internal async Task RemoveAllAsyncImpl()
        {
            // Clears the whole layer with one call carrying only the layer id instead of one
            // removal per pin, then empties the list so Count returns 0.
            await SvgPinLayer.ScriptExecutor.ExecuteScriptAsync(
                "removeAdvancedMarkerLayer",
                new object[]
                {
                    SvgPinLayer.Id
                }
            );

            SvgPins.Clear();
        }

        /// <summary>
        /// This setter and the ones after it share one pattern: script call first, then the same
        /// value copied onto the local pin, so a throw leaves local state unchanged.
        /// </summary>
        internal async Task SetInspectableAsyncImpl(int index, bool inspectable)
        {
            await SvgPinLayer.ScriptExecutor.ExecuteScriptAsync(
                "setAdvancedMarkerInspectable",
                new object[]
                {
                    SvgPinLayer.Id,
                    index,
                    inspectable
                }
            );

            SvgPins[index].Inspectable = inspectable;
        }

        internal async Task SetClickableAsyncImpl(int index, bool clickable)
        {
            await SvgPinLayer.ScriptExecutor.ExecuteScriptAsync(
                "setAdvancedMarkerClickable",
                new object[]
                {
                    SvgPinLayer.Id,
                    index,
                    clickable
                }
            );

            SvgPins[index].Clickable = clickable;
        }

        internal async Task SetDoubleClickableAsyncImpl(int index, bool doubleClickable)
        {
            await SvgPinLayer.ScriptExecutor.ExecuteScriptAsync(
                "setAdvancedMarkerDoubleClickable",
                new object[]
                {
                    SvgPinLayer.Id,
                    index,
                    doubleClickable
                }
            );

            SvgPins[index].DoubleClickable = doubleClickable;
        }

        internal async Task SetVisibleAsyncImpl(int index, bool visible)
        {
            await SvgPinLayer.ScriptExecutor.ExecuteScriptAsync(
                "setAdvancedMarkerVisible",
                new object[]
                {
                    SvgPinLayer.Id,
                    index,
                    visible
                }
            );

            SvgPins[index].Visible = visible;
        }

        /// <summary>
        /// No range check here; the public SetZIndexAsync is the only place that filters negative
        /// values.
        /// </summary>
        internal async Task SetZIndexAsyncImpl(int index, int zIndex)
        {
            await SvgPinLayer.ScriptExecutor.ExecuteScriptAsync(
                "setAdvancedMarkerZIndex",
                new object[]
                {
                    SvgPinLayer.Id,
                    index,
                    zIndex
                }
            );

            SvgPins[index].ZIndex = zIndex;
        }

        internal async Task SetDraggableAsyncImpl(int index, bool draggable)
        {
            await SvgPinLayer.ScriptExecutor.ExecuteScriptAsync(
                "setAdvancedMarkerDraggable",
                new object[]
                {
                    SvgPinLayer.Id,
                    index,
                    draggable
                }
            );

            SvgPins[index].Draggable = draggable;
        }

        /// <summary>
        /// Controls only whether the description is shown; the text itself is set through
        /// SetDescriptionAsyncImpl.
        /// </summary>
        internal async Task SetShowDescriptionAsyncImpl(
            int index,
            bool showDescription
        )
        {
            await SvgPinLayer.ScriptExecutor.ExecuteScriptAsync(
                "setAdvancedMarkerShowDescription",
                new object[]
                {
                    SvgPinLayer.Id,
                    index,
                    showDescription
                }
            );

            SvgPins[index].ShowDescription = showDescription;
        }

        /// <summary>
        /// Sends only the SVG text for the pin's current mode; location, description and flags are
        /// not resent, and the local pin is not modified.
        /// </summary>
        internal async Task UpdateSvgPinAsync(int index)
        {
            var svgPin = SvgPins[index];
            var displaySettings = svgPin.GetDisplaySettings(svgPin.DisplayMode);

            // Falls back to the layer default with the same cast as in CreateSvgPinAsync, so a pin
            // with no settings for its mode is still drawn.
            if (displaySettings == null) {
                displaySettings = (DisplaySettings.AdvancedMarkers.SvgPinDisplaySettings)SvgPinLayer.GetDefaultDisplaySettings(svgPin.DisplayMode);
            }

            await SvgPinLayer.ScriptExecutor.ExecuteScriptAsync(
                "updateAdvancedMarker",
                new object[]
                {
                    SvgPinLayer.Id,
                    index,
                    StringsUtils.NullToEmpty(displaySettings.SvgText)
                }
            );
        }
    }
}
