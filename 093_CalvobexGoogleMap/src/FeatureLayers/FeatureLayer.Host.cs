// Rest of the partial class FeatureLayer (not in the repository; written from its callers): the layer's settings
// by mode and its link to the map's page, under the names the layers and their collections use.
using System;
using Calvobex.GoogleMap.DisplaySettings;
using Calvobex.GoogleMap.Features.Collections.MarkerCollections;

namespace Calvobex.GoogleMap.FeatureLayers
{
    public abstract partial class FeatureLayer
    {
        /// <summary>
        /// Reads the slot whose index is the integer value of EFeatureDisplayMode.Normal. The
        /// enum's numbers must therefore match the slot positions in DisplaySettings; reordering
        /// the enum would hand back another mode's settings.
        /// </summary>
        internal FeatureDisplaySettings GetDisplaySettings() => DisplaySettings[(int)EFeatureDisplayMode.Normal];

        /// <summary>
        /// Same lookup, with Highlight's integer value as the index; every highlight getter and
        /// property below ends here.
        /// </summary>
        internal FeatureDisplaySettings GetHighlightDisplaySettings() => DisplaySettings[(int)EFeatureDisplayMode.Highlight];

        /// <summary>The layer's settings for the mode, which a feature without settings of its own takes.</summary>
        internal FeatureDisplaySettings GetDefaultDisplaySettings(EFeatureDisplayMode displayMode) => GetDisplaySettings(displayMode);

        // The same settings under the names the layers and collections use.
        internal FeatureDisplaySettings _getDisplaySettings(EFeatureDisplayMode displayMode) => GetDisplaySettings(displayMode);
        /// <summary>
        /// Like the other mode-taking getters here, this only forwards to
        /// GetDisplaySettings(displayMode), so all of them return the same object for the same
        /// mode.
        /// </summary>
        internal FeatureDisplaySettings GetLayerDisplaySettings(EFeatureDisplayMode displayMode) => GetDisplaySettings(displayMode);
        /// <summary>
        /// Despite its name, this keeps no separate copy. It writes through SetDisplaySettings
        /// exactly as SetLayerDisplaySettings does, so a later read by any getter sees this value.
        /// </summary>
        internal void CacheDisplaySettings(EFeatureDisplayMode displayMode, FeatureDisplaySettings settings) => SetDisplaySettings(displayMode, settings);
        internal void SetLayerDisplaySettings(EFeatureDisplayMode displayMode, FeatureDisplaySettings settings) => SetDisplaySettings(displayMode, settings);
        /// <summary>
        /// This is not an async method: SetDisplaySettings runs at once on the caller's thread and
        /// an already completed task is returned, so an exception from SetDisplaySettings is thrown
        /// at the call rather than stored in the task.
        /// </summary>
        internal System.Threading.Tasks.Task SetDisplaySettingAsync(EFeatureDisplayMode displayMode, FeatureDisplaySettings settings)
        {
            SetDisplaySettings(displayMode, settings);
            return System.Threading.Tasks.Task.CompletedTask;
        }
        /// <summary>
        /// These read-only views call the getters on each access, so they reflect the latest set
        /// value rather than a snapshot.
        /// </summary>
        internal FeatureDisplaySettings _displaySettings => GetDisplaySettings();
        internal FeatureDisplaySettings _highlightDisplaySettings => GetHighlightDisplaySettings();
        /// <summary>
        /// displaySettings and DefaultDisplaySettings read and write the same Normal slot, and the
        /// two highlight properties below share the Highlight slot, so setting one is seen through
        /// its twin.
        /// </summary>
        internal FeatureDisplaySettings displaySettings { get => GetDisplaySettings(); set => SetDisplaySettings(EFeatureDisplayMode.Normal, value); }
        internal FeatureDisplaySettings DefaultDisplaySettings { get => GetDisplaySettings(); set => SetDisplaySettings(EFeatureDisplayMode.Normal, value); }
        internal FeatureDisplaySettings highlightDisplaySettings { get => GetHighlightDisplaySettings(); set => SetDisplaySettings(EFeatureDisplayMode.Highlight, value); }
        internal FeatureDisplaySettings HighlightDisplaySettings { get => GetHighlightDisplaySettings(); set => SetDisplaySettings(EFeatureDisplayMode.Highlight, value); }

        /// <summary>Checks that the map is ready before the layer changes (the map's check, handed in as Initialize).</summary>
        internal void ThrowIfRemoved() => Initialize();
        /// <summary>
        /// Every entry in this group runs Initialize. The methods call it at once, while the Action
        /// properties hand back a new delegate bound to this layer's Initialize on each read, which
        /// runs only when invoked.
        /// </summary>
        internal void EnsureValidState() => Initialize();
        internal Action collectionReadyAction => Initialize;
        internal Action LayerCreatedCallback => Initialize;
        internal Action EnsureFeatureLayerCreated => Initialize;
        internal Action InitializedIndicator => Initialize;
        internal Action VerifyAccess => Initialize;
        internal Action EnsureOpened => Initialize;
        internal Action LoadingStarted => Initialize;
        internal Action _chamber => Initialize;
        internal Action OnEditMethodInvokingEvent => Initialize;
        internal Action CheckIfFeatureLayerIsOnTheMap => Initialize;
        internal Action Handler => Initialize;
        internal Action EnsureValid => Initialize;
        internal Action _ensureLayerValid => Initialize;
        /// <summary>
        /// Builds a new FeatureLayerEditMode on each read; its InvokeInEditMode simply runs
        /// Initialize.
        /// </summary>
        internal FeatureLayerEditMode MapControl => new FeatureLayerEditMode(Initialize);
        internal void EnsureInitialized() => Initialize();
        internal Action SetMapUpdate => Initialize;

        /// <summary>The map's page-script runner.</summary>
        internal MapInstance Map => MapInstance;
        /// <summary>
        /// All these aliases return the current MapInstance at each read, so they follow it if it
        /// is replaced; Webview and WebView are distinct members that differ only by case.
        /// </summary>
        internal MapInstance gMapView => MapInstance;
        internal MapInstance ScriptBridge => MapInstance;
        internal MapInstance ScriptExecutor => MapInstance;
        internal MapInstance ScriptRunner => MapInstance;
        internal MapInstance Webview => MapInstance;
        internal MapInstance WebView => MapInstance;
        /// <summary>
        /// Each read wraps the current MapInstance in a new LayerScripts; both properties give the
        /// same type, so either one exposes the marker and rectangle calls alike.
        /// </summary>
        internal LayerScripts _markerOverlay => new LayerScripts(MapInstance);
        internal LayerScripts _rectangleLayerHelper => new LayerScripts(MapInstance);

        /// <summary>The page's functions for the layer's features.</summary>
        internal ScriptLibrary ApiScriptLibrary { get; } = new ScriptLibrary();
    }

    /// <summary>The layer's edit-mode entry: the map's check before a layer setting changes.</summary>
    internal sealed class FeatureLayerEditMode
    {
        /// <summary>
        /// The action given at construction. The constructor doesn't check it, so a null action
        /// fails only when InvokeInEditMode calls it, with a NullReferenceException.
        /// </summary>
        private readonly Action _check;
        internal FeatureLayerEditMode(Action check) { _check = check; }
        internal void InvokeInEditMode() => _check();
    }

    /// <summary>A layer's typed page calls (marker overlay, rectangle helper): each calls the page function of its name.</summary>
    internal sealed class LayerScripts
    {
        /// <summary>
        /// Every call goes through this map's EvaluateScriptAsync and returns its string task
        /// unchanged.
        /// </summary>
        private readonly MapInstance _map;
        internal LayerScripts(MapInstance map) { _map = map; }
        /// <summary>
        /// Each method passes its own C# name, through nameof, as the page function name, followed
        /// by its arguments in the declared order; renaming a method here changes which page
        /// function is called. AddAsync sends twelve values, starting with id.
        /// </summary>
        internal System.Threading.Tasks.Task<string> AddAsync(object id, object lat, object lng, object iconPath, object description, object showDescription, object inspectable, object clickable, object doubleClickable, object visible, object zIndex, object draggable) => _map.EvaluateScriptAsync(nameof(AddAsync), id, lat, lng, iconPath, description, showDescription, inspectable, clickable, doubleClickable, visible, zIndex, draggable);
        /// <summary>
        /// The params forms pass the array straight through; a caller writing a lone null literal
        /// passes a null array rather than an array holding null.
        /// </summary>
        internal System.Threading.Tasks.Task<string> AddRectangleAsync(params object[] args) => _map.EvaluateScriptAsync(nameof(AddRectangleAsync), args);
        internal System.Threading.Tasks.Task<string> RemoveAllAsync(object id) => _map.EvaluateScriptAsync(nameof(RemoveAllAsync), id);
        internal System.Threading.Tasks.Task<string> RemoveAsync(object id, object index) => _map.EvaluateScriptAsync(nameof(RemoveAsync), id, index);
        internal System.Threading.Tasks.Task<string> RemoveRectangleAllAsync(params object[] args) => _map.EvaluateScriptAsync(nameof(RemoveRectangleAllAsync), args);
        internal System.Threading.Tasks.Task<string> RemoveRectangleAsync(params object[] args) => _map.EvaluateScriptAsync(nameof(RemoveRectangleAsync), args);
        /// <summary>
        /// The fixed forms send id, then index, then the one value, in that order.
        /// </summary>
        internal System.Threading.Tasks.Task<string> SetClickableAsync(object id, object index, object clickable) => _map.EvaluateScriptAsync(nameof(SetClickableAsync), id, index, clickable);
        internal System.Threading.Tasks.Task<string> SetDoubleClickableAsync(object id, object index, object doubleClickable) => _map.EvaluateScriptAsync(nameof(SetDoubleClickableAsync), id, index, doubleClickable);
        internal System.Threading.Tasks.Task<string> SetDraggableAsync(object id, object index, object draggable) => _map.EvaluateScriptAsync(nameof(SetDraggableAsync), id, index, draggable);
        internal System.Threading.Tasks.Task<string> SetInspectableAsync(object id, object index, object inspectable) => _map.EvaluateScriptAsync(nameof(SetInspectableAsync), id, index, inspectable);
        internal System.Threading.Tasks.Task<string> SetLocationAsync(params object[] args) => _map.EvaluateScriptAsync(nameof(SetLocationAsync), args);
        internal System.Threading.Tasks.Task<string> SetRectangleBoundsAsync(params object[] args) => _map.EvaluateScriptAsync(nameof(SetRectangleBoundsAsync), args);
        internal System.Threading.Tasks.Task<string> SetRectangleClickableAsync(params object[] args) => _map.EvaluateScriptAsync(nameof(SetRectangleClickableAsync), args);
        internal System.Threading.Tasks.Task<string> SetRectangleDoubleClickableAsync(params object[] args) => _map.EvaluateScriptAsync(nameof(SetRectangleDoubleClickableAsync), args);
        internal System.Threading.Tasks.Task<string> SetRectangleDraggableAsync(params object[] args) => _map.EvaluateScriptAsync(nameof(SetRectangleDraggableAsync), args);
        internal System.Threading.Tasks.Task<string> SetRectangleEditableAsync(params object[] args) => _map.EvaluateScriptAsync(nameof(SetRectangleEditableAsync), args);
        internal System.Threading.Tasks.Task<string> SetRectangleInspectableAsync(params object[] args) => _map.EvaluateScriptAsync(nameof(SetRectangleInspectableAsync), args);
        internal System.Threading.Tasks.Task<string> SetRectangleStyleAsync(params object[] args) => _map.EvaluateScriptAsync(nameof(SetRectangleStyleAsync), args);
        internal System.Threading.Tasks.Task<string> SetRectangleVisibleAsync(params object[] args) => _map.EvaluateScriptAsync(nameof(SetRectangleVisibleAsync), args);
        internal System.Threading.Tasks.Task<string> SetRectangleZIndexAsync(params object[] args) => _map.EvaluateScriptAsync(nameof(SetRectangleZIndexAsync), args);
        internal System.Threading.Tasks.Task<string> SetShowDescriptionAsync(object id, object index, object showDescription) => _map.EvaluateScriptAsync(nameof(SetShowDescriptionAsync), id, index, showDescription);
        internal System.Threading.Tasks.Task<string> SetVisibleAsync(object id, object index, object visible) => _map.EvaluateScriptAsync(nameof(SetVisibleAsync), id, index, visible);
        internal System.Threading.Tasks.Task<string> SetZIndexAsync(object id, object index, object zIndex) => _map.EvaluateScriptAsync(nameof(SetZIndexAsync), id, index, zIndex);
        /// <summary>
        /// Sends id, index, iconPath and description, four values in that order.
        /// </summary>
        internal System.Threading.Tasks.Task<string> UpdateAsync(object id, object index, object iconPath, object description) => _map.EvaluateScriptAsync(nameof(UpdateAsync), id, index, iconPath, description);
    }
}
