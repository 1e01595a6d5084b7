/*
 * Keeps a C# list of icon markers in step with a JavaScript map layer, with each icon addressed by
 * its position in that list. Every public method first calls the layer's LayerCreatedCallback and
 * then hands off to an internal method. The internal method issues a script call through the
 * layer's ScriptExecutor, passing the layer's Id and usually the icon index, and then updates the
 * stored Icon. Adding an icon and refreshing its image both resolve a settings object, build an
 * icon path from it and turn that path into a URL through IconFileStore. Because script calls
 * identify icons by index, list order has to match the order on the script side.
 */
namespace Calvobex.GoogleMap.Features.Collections.MarkerCollections
{
  using System.Collections.Generic;
  using System.Threading.Tasks;
  using Data;
  using DisplaySettings;
  using DisplaySettings.Markers;
  using Exceptions;
  using FeatureLayers.MarkerLayers;
  using Markers;

  /// <summary>
  /// Only code with internal access can create an instance, and it must supply the owning layer;
  /// outside callers read icons through the indexer and Count.
  /// </summary>
  public sealed class IconCollection
  {
    #region Member variables
    /// <summary>
    /// Layer that routes every script call in this class and supplies the default settings and
    /// flags used when an icon is added.
    /// </summary>
    private IconLayer mlayIconLayerRef;
    /// <summary>
    /// Icons in script order: the list position of an icon is the index passed to every index-based
    /// script call.
    /// </summary>
    private List<Icon> mlstIconStateCollection;
    #endregion

    #region Properties
    internal IconLayer IconLayerRef
    {
      get => this.mlayIconLayerRef;
      private set => this.mlayIconLayerRef = value;
    }

    internal List<Icon> IconStateCollection
    {
      get => this.mlstIconStateCollection;
      private set => this.mlstIconStateCollection = value;
    }

    /// <summary>
    /// Indexes straight into the list, so an index outside 0..Count-1 throws
    /// ArgumentOutOfRangeException.
    /// </summary>
    public Icon this[int i] => this.IconStateCollection[i];

    public int Count => this.IconStateCollection.Count;
    #endregion

    #region Constructors
    /// <summary>
    /// The collection always starts empty, and the layer reference is stored exactly as passed in.
    /// </summary>
    internal IconCollection(IconLayer icoLayerRef)
    {
      this.IconLayerRef = icoLayerRef;
      this.IconStateCollection = new List<Icon>();
    }
    #endregion

    #region Methods

    // Public Add methods
    public async Task AddAsync(Icon icon)
    {
      // Every public method calls LayerCreatedCallback first, before any check or state change.
      this.IconLayerRef.LayerCreatedCallback();

      await this.InternalAddAsync(icon);
    }

    public async Task AddAsync( Icon icon
                              , EFeatureDisplayMode displayMode
                              , IconDisplaySettings displaySettings
                              , IconDisplaySettings highlightDisplaySettings)
    {
      this.IconLayerRef.LayerCreatedCallback();

      // The mode and both settings are placed on the icon before InternalAddAsync resolves its
      // path, so they take precedence over the layer's. For example, with displayMode Highlight
      // the highlight settings are used, and if they are null the layer's Highlight settings are
      // used instead.
      icon.DisplayMode = displayMode;
      icon.SetDisplaySettings(EFeatureDisplayMode.Normal, displaySettings);
      icon.SetDisplaySettings(EFeatureDisplayMode.Highlight, highlightDisplaySettings);
      await this.InternalAddAsync(icon);
    }

    public async Task SetDisplaySettingsAsync( int iconIndex
                                             , EFeatureDisplayMode displayMode
                                             , IconDisplaySettings displaySettings)
    {
      this.IconLayerRef.LayerCreatedCallback();

      await this.InternalSetDisplaySettingsAsync( iconIndex
                                                , displayMode
                                                , displaySettings);
    }

    /// <summary>
    /// Set drawing method of icon
    /// </summary>
    public async Task SetDisplayModeAsync( int iconIndex
                                         , EFeatureDisplayMode displayMode)
    {
      this.IconLayerRef.LayerCreatedCallback();

      // The mode is stored before the script call, and the update re-resolves the image for the
      // new mode. If the script call throws, the stored mode has still changed.
      this.IconStateCollection[iconIndex].DisplayMode = displayMode;

      await this.InternalUpdateIconAsync(iconIndex);
    }

    public async Task SetDescriptionAsync(int iconIndex, string description)
    {
      this.IconLayerRef.LayerCreatedCallback();

      // Null and empty both become "", so this method never stores a null Description and Encode
      // always receives a string.
      if (string.IsNullOrEmpty(description))
        description = "";

      this.IconStateCollection[iconIndex].Description = description;
      await this.InternalUpdateIconAsync(iconIndex);
    }

    public async Task SetLocationAsync(int iconIndex, double lat, double lng)
    {
      this.IconLayerRef.LayerCreatedCallback();

      await this.InternalSetLocationAsync(iconIndex, lat, lng);
    }

    public async Task RemoveAsync(int iconIndex)
    {
      this.IconLayerRef.LayerCreatedCallback();

      await this.InternalRemoveAsync(iconIndex);
    }

    public async Task RemoveAllAsync()
    {
      this.IconLayerRef.LayerCreatedCallback();

      await this.InternalRemoveAllAsync();
    }

    public async Task SetInspectableAsync(int iconIndex, bool inspectable)
    {
      this.IconLayerRef.LayerCreatedCallback();

      await this.InternalSetInspectableAsync(iconIndex, inspectable);
    }

    public async Task SetClickableAsync(int iconIndex, bool clickable)
    {
      this.IconLayerRef.LayerCreatedCallback();

      await this.InternalSetClickableAsync(iconIndex, clickable);
    }

    public async Task SetDoubleClickableAsync(int iconIndex, bool doubleClickable)
    {
      this.IconLayerRef.LayerCreatedCallback();

      await this.InternalSetDoubleClickableAsync( iconIndex
                                                , doubleClickable);
    }

    public async Task SetVisibleAsync(int iconIndex, bool visible)
    {
      this.IconLayerRef.LayerCreatedCallback();

      await this.InternalSetVisibleAsync(iconIndex, visible);
    }

    public async Task SetZIndexAsync(int iconIndex, int zIndex)
    {
      this.IconLayerRef.LayerCreatedCallback();

      // A negative z-index is ignored without any error, but only after the callback has run;
      // nothing is sent and no state changes. For example, -1 is dropped and 0 goes through.
      if (zIndex < 0)
        return;

      await this.InternalSetZIndexAsync(iconIndex, zIndex);
    }

    public async Task SetDraggableAsync(int iconIndex, bool draggable)
    {
      this.IconLayerRef.LayerCreatedCallback();

      await this.InternalSetDraggableAsync(iconIndex, draggable);
    }

    public async Task SetShowDescriptionAsync(int iconIndex, bool showDescription)
    {
      this.IconLayerRef.LayerCreatedCallback();

      await this.InternalSetShowDescriptionAsync(iconIndex, showDescription);
    }
    #endregion

    #region Internal Methods
    internal async Task InternalAddAsync(Icon icon)
    {
      // The icon's own settings for its current mode take priority, and the layer's settings for
      // that mode are the fallback. The cast assumes the layer returns IconDisplaySettings and
      // throws InvalidCastException if it does not.
      var displaySettings = icon.GetDisplaySettings(icon.DisplayMode) ??
                            (IconDisplaySettings)this.IconLayerRef.GetDisplaySettings(icon.DisplayMode);
      // The path depends on the resolved settings, the store location and the icon's Text. It is
      // then converted to a URL before it is sent.
      var iconPath = PointIconDrawingUtility.GetIconPath( displaySettings
                                                        , IconFileStore.Location
                                                        , icon.Text);
      iconPath = IconFileStore.GetUrl(iconPath);

      // Whatever flags the caller set on the icon are overwritten with the layer's current values,
      // so a new icon always starts with the layer's settings. Per-icon values can only be changed
      // afterwards through the Set methods.
      icon.ShowDescription = this.IconLayerRef.GetShowDescription();
      icon.Inspectable = this.IconLayerRef.GetInspectable();
      icon.Clickable = this.IconLayerRef.GetClickable();
      icon.DoubleClickable = this.IconLayerRef.GetDoubleClickable();
      icon.Visible = this.IconLayerRef.GetVisible();
      icon.ZIndex = this.IconLayerRef.GetZIndex();
      icon.Draggable = this.IconLayerRef.GetDraggable();

      // JavaScript
      await this.IconLayerRef.ScriptExecutor
        .ExecuteFunctionAsync( Static.Constants.INTEROP_IconLayerAddIcon
                             , this.IconLayerRef.Id
                             , icon.Lat
                             , icon.Lng
                             , iconPath
                             , ScriptText.Encode(icon.Description)
                             , icon.ShowDescription
                             , icon.Inspectable
                             , icon.Clickable
                             , icon.DoubleClickable
                             , icon.Visible
                             , icon.ZIndex
                             , icon.Draggable);

      // Repo
      this.IconStateCollection.Add(icon);
    }

    internal async Task InternalSetDisplaySettingsAsync( int iconIndex
                                                       , EFeatureDisplayMode displayMode
                                                       , IconDisplaySettings displaySettings)
    {
      // Settings are stored for the given mode even when it is not the icon's current mode. In
      // that case the update resends the image for the current mode, so nothing visible changes
      // until the mode is switched.
      this.IconStateCollection[iconIndex].SetDisplaySettings( displayMode
                                                            , displaySettings);

      await this.InternalUpdateIconAsync(iconIndex);
    }

    internal async Task InternalUpdateIconAsync(int iconIndex)
    {
      // The path is resolved the same way as in InternalAddAsync, so changes to mode, settings or
      // Text are reflected. Only the path and the encoded description are sent.
      var icon = this.IconStateCollection[iconIndex];
      var displaySettings = icon.GetDisplaySettings(icon.DisplayMode) ??
                            (IconDisplaySettings)this.IconLayerRef.GetDisplaySettings(icon.DisplayMode);
      var iconPath = PointIconDrawingUtility.GetIconPath( displaySettings
                                                        , IconFileStore.Location
                                                        , icon.Text);
      iconPath = IconFileStore.GetUrl(iconPath);

      // JavaScript
      await this.IconLayerRef.ScriptExecutor
        .ExecuteFunctionAsync( Static.Constants.INTEROP_IconLayerSetDescription
                             , this.IconLayerRef.Id
                             , iconIndex
                             , iconPath
                             , ScriptText.Encode(icon.Description));
    }

    /// <summary>
    /// Unlike the mode and description updates, the script call comes first. If it throws, the
    /// stored coordinates keep their old values.
    /// </summary>
    internal async Task InternalSetLocationAsync(int iconIndex, double lat, double lng)
    {
      // JavaScript
      await this.IconLayerRef.ScriptExecutor
        .ExecuteFunctionAsync( Static.Constants.INTEROP_IconLayerSetLocation
                             , this.IconLayerRef.Id
                             , iconIndex
                             , lat
                             , lng);

      this.IconStateCollection[iconIndex].Lat = lat;
      this.IconStateCollection[iconIndex].Lng = lng;
    }

    internal async Task InternalRemoveAsync(int iconIndex)
    {
      // JavaScript
      await this.IconLayerRef.ScriptExecutor
        .ExecuteFunctionAsync( Static.Constants.INTEROP_IconLayerRemove
                             , this.IconLayerRef.Id
                             , iconIndex);

      // RemoveAt shifts every later icon down by one. For example, removing index 1 from [A, B, C]
      // leaves C at index 1, and later index-based calls expect the script side to renumber the
      // same way.
      this.IconStateCollection.RemoveAt(iconIndex);
    }

    internal async Task InternalRemoveAllAsync()
    {
      // JavaScript 
      await this.IconLayerRef.ScriptExecutor
        .ExecuteFunctionAsync( Static.Constants.INTEROP_IconLayerRemoveAll
                             , this.IconLayerRef.Id);

      // The list is cleared only after the script call succeeds, so afterwards Count is 0 and new
      // icons start again at index 0.
      this.IconStateCollection.Clear();
    }

    /// <summary>
    /// The flag setters below all follow the same pattern: send the new value for one icon index,
    /// then store it on the Icon only once the call has completed.
    /// </summary>
    internal async Task InternalSetInspectableAsync(int iconIndex, bool inspectable)
    {
      // JavaScript
      await this.IconLayerRef.ScriptExecutor
        .ExecuteFunctionAsync( Static.Constants.INTEROP_IconLayerSetInspectable
                             , this.IconLayerRef.Id
                             , iconIndex
                             , inspectable);

      this.IconStateCollection[iconIndex].Inspectable = inspectable;
    }

    internal async Task InternalSetClickableAsync(int iconIndex, bool clickable)
    {
      // JavaScript
      await this.IconLayerRef.ScriptExecutor
        .ExecuteFunctionAsync( Static.Constants.INTEROP_IconLayerSetClickable
                             , this.IconLayerRef.Id
                             , iconIndex
                             , clickable);

      this.IconStateCollection[iconIndex].Clickable = clickable;
    }

    internal async Task InternalSetDoubleClickableAsync(int iconIndex, bool doubleClickable)
    {
      // JavaScript
      await this.IconLayerRef.ScriptExecutor
        .ExecuteFunctionAsync( Static.Constants.INTEROP_IconLayerSetDoubleClickable
                             , this.IconLayerRef.Id
                             , iconIndex
                             , doubleClickable);

      this.IconStateCollection[iconIndex].DoubleClickable = doubleClickable;
    }

    internal async Task InternalSetVisibleAsync(int iconIndex, bool visible)
    {
      // JavaScript
      await this.IconLayerRef.ScriptExecutor
        .ExecuteFunctionAsync( Static.Constants.INTEROP_IconLayerSetVisible
                             , this.IconLayerRef.Id
                             , iconIndex
                             , visible);

      this.IconStateCollection[iconIndex].Visible = visible;
    }

    /// <summary>
    /// Negative values are already filtered out by SetZIndexAsync, but this internal entry point
    /// accepts any int.
    /// </summary>
    internal async Task InternalSetZIndexAsync(int iconIndex, int zIndex)
    {
      // JavaScript
      await this.IconLayerRef.ScriptExecutor
        .ExecuteFunctionAsync( Static.Constants.INTEROP_IconLayerSetZIndex
                             , this.IconLayerRef.Id
                             , iconIndex
                             , zIndex);

      this.IconStateCollection[iconIndex].ZIndex = zIndex;
    }

    internal async Task InternalSetDraggableAsync(int iconIndex, bool draggable)
    {
      // JavaScript
      await this.IconLayerRef.ScriptExecutor
        .ExecuteFunctionAsync( Static.Constants.INTEROP_IconLayerSetDraggable
                             , this.IconLayerRef.Id
                             , iconIndex
                             , draggable);

      this.IconStateCollection[iconIndex].Draggable = draggable;
    }

    /// <summary>
    /// This only changes the stored flag and the script-side flag. The description text itself is
    /// updated through SetDescriptionAsync, which goes via InternalUpdateIconAsync.
    /// </summary>
    internal async Task InternalSetShowDescriptionAsync(int iconIndex, bool showDescription)
    {
      // JavaScript
      await this.IconLayerRef.ScriptExecutor
        .ExecuteFunctionAsync( Static.Constants.INTEROP_IconLayerSetShowDescription
                             , this.IconLayerRef.Id
                             , iconIndex
                             , showDescription);

      this.IconStateCollection[iconIndex].ShowDescription = showDescription;
    }
    #endregion
  }
}
