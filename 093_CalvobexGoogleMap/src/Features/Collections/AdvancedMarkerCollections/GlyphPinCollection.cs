/*
 * Keeps a local list of glyph pins in step with a script-side layer identified by the parent
 * layer's Id. Each public async method first invokes the parent layer's VerifyAccess delegate,
 * then delegates to an internal Core method. The Core method runs a named script with the layer Id
 * and the pin's position in the list, and usually writes the new value onto the local pin as well.
 * Pins are addressed only by list index, so the order of adds and removals decides which pin an
 * index reaches. Display settings are read from the pin for its current mode, falling back to the
 * parent layer's defaults for that mode.
 */
using System.Threading.Tasks;

namespace Calvobex.GoogleMap.Features.Collections.AdvancedMarkerCollections
{
    public sealed class GlyphPinCollection
    {
        /// <summary>
        /// Supplies the access check, the Id and script runner used by every call, and the
        /// layer-wide defaults copied into each pin when it is added.
        /// </summary>
        internal Calvobex.GoogleMap.FeatureLayers.AdvancedMarkerLayers.GlyphPinLayer ParentLayer { get; private set; }
        /// <summary>
        /// A pin's position here is the index sent to every script call. Adds append to the end,
        /// and removals shift later pins down.
        /// </summary>
        internal global::System.Collections.Generic.List<Calvobex.GoogleMap.Features.AdvancedMarkers.GlyphPin> Pins { get; private set; }
        internal GlyphPinCollection(Calvobex.GoogleMap.FeatureLayers.AdvancedMarkerLayers.GlyphPinLayer parentLayer)
        {
            ParentLayer = parentLayer;
            Pins = new System.Collections.Generic.List<Calvobex.GoogleMap.Features.AdvancedMarkers.GlyphPin>();
        }
        /// <summary>
        /// Reads only the local list and, unlike the async members, skips the access check.
        /// </summary>
        public int Count { get => Pins.Count; }
        /// <summary>
        /// Uses whatever display settings and mode the pin already carries. Its interaction flags,
        /// visibility, z-index and draggability are still replaced by the layer's values in
        /// AddCoreAsync.
        /// </summary>
        public async Task AddAsync(Calvobex.GoogleMap.Features.AdvancedMarkers.GlyphPin pin)
        {
            this.ParentLayer.VerifyAccess.Invoke();
            await this.AddCoreAsync(pin);
        }
        /// <summary>
        /// Stores settings for both the Default and Highlight modes before choosing the active
        /// mode. AddCoreAsync then renders the settings of whichever mode displayMode selects, so
        /// the other set is held for a later SetDisplayModeAsync.
        /// </summary>
        public async Task AddAsync(Calvobex.GoogleMap.Features.AdvancedMarkers.GlyphPin pin, Calvobex.GoogleMap.DisplaySettings.EFeatureDisplayMode displayMode, Calvobex.GoogleMap.DisplaySettings.AdvancedMarkers.GlyphPinDisplaySettings displaySettings, Calvobex.GoogleMap.DisplaySettings.AdvancedMarkers.GlyphPinDisplaySettings highlightDisplaySettings)
        {
            this.ParentLayer.VerifyAccess.Invoke();
            pin.SetDisplaySettings(Calvobex.GoogleMap.DisplaySettings.EFeatureDisplayMode.Default, displaySettings);
            pin.SetDisplaySettings(Calvobex.GoogleMap.DisplaySettings.EFeatureDisplayMode.Highlight, highlightDisplaySettings);
            pin.DisplayMode = displayMode;
            await this.AddCoreAsync(pin);
        }

        public async Task SetDisplaySettingsAsync(int index, Calvobex.GoogleMap.DisplaySettings.EFeatureDisplayMode displayMode, Calvobex.GoogleMap.DisplaySettings.AdvancedMarkers.GlyphPinDisplaySettings displaySettings)
        {
            this.ParentLayer.VerifyAccess.Invoke();
            await this.SetDisplaySettingsCoreAsync(index, displayMode, displaySettings);
        }

        /// <summary>
        /// Access is verified here too, so the public path checks twice. Settings are stored for
        /// the given mode, but the refresh sends the settings of the pin's current mode. For
        /// example, changing Highlight settings while the pin shows Default leaves its appearance
        /// unchanged until the mode switches.
        /// </summary>
        internal async Task SetDisplaySettingsCoreAsync(int index, Calvobex.GoogleMap.DisplaySettings.EFeatureDisplayMode displayMode, Calvobex.GoogleMap.DisplaySettings.AdvancedMarkers.GlyphPinDisplaySettings displaySettings)
        {
            this.ParentLayer.VerifyAccess.Invoke();
            this.Pins[index].SetDisplaySettings(displayMode, displaySettings);
            await this.RefreshDisplaySettingsAsync(index);
        }

        /// <summary>
        /// The mode is written locally before the refresh reads it back. An index outside the list
        /// throws from List before any script runs.
        /// </summary>
        public async Task SetDisplayModeAsync(int index, Calvobex.GoogleMap.DisplaySettings.EFeatureDisplayMode displayMode)
        {
            this.ParentLayer.VerifyAccess.Invoke();
            this.Pins[index].DisplayMode = displayMode;
            await this.RefreshDisplaySettingsAsync(index);
        }

        public async Task SetDescriptionAsync(int index, string description)
        {
            this.ParentLayer.VerifyAccess.Invoke();
            await SetDescriptionCoreAsync(index, description);
        }

        public async Task SetLocationAsync(int index, double lat, double lng)
        {
            this.ParentLayer.VerifyAccess.Invoke();
            await SetLocationCoreAsync(index, lat, lng);
        }

        public async Task SetAltitudeAsync(int index, double altitude)
        {
            this.ParentLayer.VerifyAccess.Invoke();
            await SetAltitudeCoreAsync(index, altitude);
        }

        public async Task SetCollisionBehaviorAsync(int index, Calvobex.GoogleMap.Features.AdvancedMarkers.ECollisionBehavior collisionBehavior)
        {
            this.ParentLayer.VerifyAccess.Invoke();
            await SetCollisionBehaviorCoreAsync(index, collisionBehavior);
        }

        public async Task RemoveAsync(int index)
        {
            this.ParentLayer.VerifyAccess.Invoke();
            await RemoveCoreAsync(index);
        }

        public async Task RemoveAllAsync()
        {
            this.ParentLayer.VerifyAccess.Invoke();
            await RemoveAllCoreAsync();
        }

        public async Task SetInspectableAsync(int index, bool inspectable)
        {
            this.ParentLayer.VerifyAccess.Invoke();
            await SetInspectableCoreAsync(index, inspectable);
        }

        public async Task SetClickableAsync(int index, bool clickable)
        {
            this.ParentLayer.VerifyAccess.Invoke();
            await SetClickableCoreAsync(index, clickable);
        }

        public async Task SetDoubleClickableAsync(int index, bool doubleClickable)
        {
            this.ParentLayer.VerifyAccess.Invoke();
            await SetDoubleClickableCoreAsync(index, doubleClickable);
        }

        public async Task SetVisibleAsync(int index, bool visible)
        {
            this.ParentLayer.VerifyAccess.Invoke();
            await SetVisibleCoreAsync(index, visible);
        }

        /// <summary>
        /// A negative z-index is ignored without error. For example, -1 returns here with no script
        /// call and no local change, while 0 and above are applied.
        /// </summary>
        public async Task SetZIndexAsync(int index, int zIndex)
        {
            this.ParentLayer.VerifyAccess.Invoke();
            if (zIndex < 0)
            {
                return;
            }
            await SetZIndexCoreAsync(index, zIndex);
        }

        public async Task SetDraggableAsync(int index, bool draggable)
        {
            this.ParentLayer.VerifyAccess.Invoke();
            await SetDraggableCoreAsync(index, draggable);
        }

        public async Task SetShowDescriptionAsync(int index, bool showDescription)
        {
            this.ParentLayer.VerifyAccess.Invoke();
            await SetShowDescriptionCoreAsync(index, showDescription);
        }

        /// <summary>
        /// Resolves the settings for the pin's current mode and turns both colours into CSS
        /// strings. It then overwrites seven pin properties with the layer's current values,
        /// discarding any the caller set on the pin beforehand.
        /// </summary>
        internal async Task AddCoreAsync(Calvobex.GoogleMap.Features.AdvancedMarkers.GlyphPin pin)
        {
            var displaySettings = pin.GetDisplaySettings(pin.DisplayMode);
            if (displaySettings == null)
            {
                // The cast requires the layer's default for this mode to be a
                // GlyphPinDisplaySettings. Any other type throws InvalidCastException before
                // anything is sent.
                displaySettings = (Calvobex.GoogleMap.DisplaySettings.AdvancedMarkers.GlyphPinDisplaySettings)this.ParentLayer.GetDefaultDisplaySettings(pin.DisplayMode);
            }
            var color = displaySettings.FillColor.ToCssColorString();
            var borderColor = displaySettings.BorderColor.ToCssColorString();
            pin.ShowDescription = this.ParentLayer.GetShowDescription();
            pin.Inspectable = this.ParentLayer.GetInspectable();
            pin.Clickable = this.ParentLayer.GetClickable();
            pin.DoubleClickable = this.ParentLayer.GetDoubleClickable();
            pin.Visible = this.ParentLayer.GetVisible();
            pin.ZIndex = this.ParentLayer.GetZIndex();
            pin.Draggable = this.ParentLayer.GetDraggable();
            // The add script receives a single pin. Glyph path and description travel as JSON
            // strings, and collision behavior travels as its integer value.
            await this.ParentLayer.ScriptRunner.RunScriptAsync(
                "GlyphPinLayer_AddRange",
                this.ParentLayer.Id,
                pin.Lat,
                pin.Lng,
                pin.Altitude,
                (int)pin.CollisionBehavior,
                color,
                borderColor,
                Calvobex.GoogleMap.Coders.RestJsonEncoder.ToJsonString(displaySettings.GlyphPath),
                displaySettings.Scale,
                Calvobex.GoogleMap.Coders.RestJsonEncoder.ToJsonString(pin.Description),
                pin.ShowDescription,
                pin.Inspectable,
                pin.Clickable,
                pin.DoubleClickable,
                pin.Visible,
                pin.ZIndex,
                pin.Draggable
            );
            // The pin is appended only after the script call completes, so a failed script leaves
            // the local list unchanged.
            this.Pins.Add(pin);
        }

        internal async Task SetDescriptionCoreAsync(int index, string description)
        {
            // Unlike most setters, this one changes the local pin before the script call, so a
            // failed script still leaves the new description stored locally.
            var pin = this.Pins[index];
            if (string.IsNullOrEmpty(description))
            {
                description = ""; //Return "" when description is null or empty so don't need do Description checking when use Description
            }
            pin.Description = description;
            await this.ParentLayer.ScriptRunner.RunScriptAsync("GlyphPinLayer_SetDescription", this.ParentLayer.Id, index, Calvobex.GoogleMap.Coders.RestJsonEncoder.ToJsonString(pin.Description));
        }

        /// <summary>
        /// Re-sends only the appearance of the pin's current mode: fill and border colour, glyph
        /// path and scale. It uses the same null fallback to the layer defaults as AddCoreAsync.
        /// </summary>
        internal async Task RefreshDisplaySettingsAsync(int index)
        {
            var pin = this.Pins[index];
            var displaySettings = pin.GetDisplaySettings(pin.DisplayMode);
            if (displaySettings == null)
            {
                displaySettings = (Calvobex.GoogleMap.DisplaySettings.AdvancedMarkers.GlyphPinDisplaySettings)this.ParentLayer.GetDefaultDisplaySettings(pin.DisplayMode);
            }
            var color = displaySettings.FillColor.ToCssColorString();
            var borderColor = displaySettings.BorderColor.ToCssColorString();
            await this.ParentLayer.ScriptRunner.RunScriptAsync(
                "GlyphPinLayer_SetDisplaySettings",
                this.ParentLayer.Id,
                index,
                color,
                borderColor,
                Calvobex.GoogleMap.Coders.RestJsonEncoder.ToJsonString(displaySettings.GlyphPath),
                displaySettings.Scale
            );
        }

        internal async Task SetInspectableCoreAsync(int index, bool inspectable)
        {
            await this.ParentLayer.ScriptRunner.RunScriptAsync("GlyphPinLayer_SetInspectable", this.ParentLayer.Id, index, inspectable);
        }

        /// <summary>
        /// The script runs first and the local pin is updated afterwards, so if the script throws,
        /// the pin keeps its previous value. The visible, z-index, draggable, show-description,
        /// location, altitude and collision setters below follow the same order.
        /// </summary>
        internal async Task SetClickableCoreAsync(int index, bool clickable)
        {
            await this.ParentLayer.ScriptRunner.RunScriptAsync("GlyphPinLayer_SetClickable", this.ParentLayer.Id, index, clickable);
            this.Pins[index].Clickable = clickable;
        }

        internal async Task SetDoubleClickableCoreAsync(int index, bool doubleClickable)
        {
            await this.ParentLayer.ScriptRunner.RunScriptAsync("GlyphPinLayer_SetDoubleClickable", this.ParentLayer.Id, index, doubleClickable);
        }

        internal async Task SetVisibleCoreAsync(int index, bool visible)
        {
            await this.ParentLayer.ScriptRunner.RunScriptAsync("GlyphPinLayer_SetVisible", this.ParentLayer.Id, index, visible);
            this.Pins[index].Visible = visible;
        }

        internal async Task SetZIndexCoreAsync(int index, int zIndex)
        {
            await this.ParentLayer.ScriptRunner.RunScriptAsync("GlyphPinLayer_SetZIndex", this.ParentLayer.Id, index, zIndex);
            this.Pins[index].ZIndex = zIndex;
        }

        internal async Task SetDraggableCoreAsync(int index, bool draggable)
        {
            await this.ParentLayer.ScriptRunner.RunScriptAsync("GlyphPinLayer_SetDraggable", this.ParentLayer.Id, index, draggable);
            this.Pins[index].Draggable = draggable;
        }

        internal async Task SetShowDescriptionCoreAsync(int index, bool showDescription)
        {
            await this.ParentLayer.ScriptRunner.RunScriptAsync("GlyphPinLayer_SetShowDescription", this.ParentLayer.Id, index, showDescription);
            this.Pins[index].ShowDescription = showDescription;
        }

        /// <summary>
        /// Latitude and longitude are sent together in one script call and then both stored on the
        /// pin.
        /// </summary>
        internal async Task SetLocationCoreAsync(int index, double lat, double lng)
        {
            await this.ParentLayer.ScriptRunner.RunScriptAsync("GlyphPinLayer_SetLocation", this.ParentLayer.Id, index, lat, lng);
            this.Pins[index].Lat = lat;
            this.Pins[index].Lng = lng;
        }

        internal async Task SetAltitudeCoreAsync(int index, double altitude)
        {
            await this.ParentLayer.ScriptRunner.RunScriptAsync("GlyphPinLayer_SetAltitude", this.ParentLayer.Id, index, altitude);
            this.Pins[index].Altitude = altitude;
        }

        internal async Task SetCollisionBehaviorCoreAsync(int index, Calvobex.GoogleMap.Features.AdvancedMarkers.ECollisionBehavior collisionBehavior)
        {
            // Sent as an integer, matching the encoding used when the pin was added.
            await this.ParentLayer.ScriptRunner.RunScriptAsync("GlyphPinLayer_SetCollisionBehavior", this.ParentLayer.Id, index, (int)collisionBehavior);
            this.Pins[index].CollisionBehavior = collisionBehavior;
        }

        /// <summary>
        /// After removal, every later pin moves down one place. For example, removing index 1 from
        /// pins A, B, C leaves C at index 1, and indexes held by callers must be adjusted.
        /// </summary>
        internal async Task RemoveCoreAsync(int index)
        {
            await this.ParentLayer.ScriptRunner.RunScriptAsync("GlyphPinLayer_Remove", this.ParentLayer.Id, index);
            this.Pins.RemoveAt(index);
        }

        /// <summary>
        /// The script clears the layer first and the local list is emptied afterwards, so Count
        /// reads 0 only once the script has completed.
        /// </summary>
        internal async Task RemoveAllCoreAsync()
        {
            await this.ParentLayer.ScriptRunner.RunScriptAsync("GlyphPinLayer_RemoveAll", this.ParentLayer.Id);
            this.Pins.Clear();
        }

        /// <summary>
        /// Returns the live pin object without an access check. Changing its properties directly
        /// runs no script, so the map is only updated through the async setters.
        /// </summary>
        public Calvobex.GoogleMap.Features.AdvancedMarkers.GlyphPin this[int i]
        {
            get
            {
                return this.Pins[i];
            }
        }
    }

}
