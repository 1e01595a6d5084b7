// The page's function names that the feature collections call (the page-script layer is not in the repository;
// written from the callers): each is the page function of the map object "cgm" of that name.
using System;
using System.IO;
using System.Linq;
using System.Web.Script.Serialization;

namespace Calvobex.GoogleMap.Features.Collections
{
    /// <summary>
    /// Each constant's value is spelled exactly like its own name, so the text sent to the page is
    /// the identifier. A rename refactoring keeps the old string, while a hand edit of the value
    /// changes the page function called.
    /// </summary>
    internal static class HtmlFunction
    {
        internal const string AddPolygon_Function = "AddPolygon_Function";
        internal const string RemoveAllPolygons_Function = "RemoveAllPolygons_Function";
        internal const string RemovePolygon_Function = "RemovePolygon_Function";
        internal const string SetPolygonClickable_Function = "SetPolygonClickable_Function";
        internal const string SetPolygonDisplaySettings_Function = "SetPolygonDisplaySettings_Function";
        internal const string SetPolygonDoubleClickable_Function = "SetPolygonDoubleClickable_Function";
        internal const string SetPolygonDraggable_Function = "SetPolygonDraggable_Function";
        internal const string SetPolygonEditable_Function = "SetPolygonEditable_Function";
        internal const string SetPolygonInspectable_Function = "SetPolygonInspectable_Function";
        internal const string SetPolygonPaths_Function = "SetPolygonPaths_Function";
        internal const string SetPolygonVisible_Function = "SetPolygonVisible_Function";
        internal const string SetPolygonZIndex_Function = "SetPolygonZIndex_Function";
    }

    /// <summary>
    /// Joins each path's ConvertToString result with '|': paths [(1,2),(3,4)] and [(5,6)] give
    /// "1,2;3,4|5,6". An empty list gives an empty string, and a null list throws
    /// ArgumentNullException from Select.
    /// </summary>
    internal static class Utilities
    {
        /// <summary>The paths as "lat,lng;lat,lng|lat,lng;…".</summary>
        internal static string ConvertPathListToString(System.Collections.Generic.List<GeoData.Path> paths) => string.Join("|", paths.Select(p => p.ConvertToString()));
    }
}

namespace Calvobex.GoogleMap.Features.Collections.MarkerCollections
{
    /// <summary>
    /// Same pattern as HtmlFunction: each constant's value equals its name.
    /// </summary>
    internal static class Static
    {
        internal static class Constants
        {
            internal const string INTEROP_IconLayerAddIcon = "INTEROP_IconLayerAddIcon";
            internal const string INTEROP_IconLayerRemove = "INTEROP_IconLayerRemove";
            internal const string INTEROP_IconLayerRemoveAll = "INTEROP_IconLayerRemoveAll";
            internal const string INTEROP_IconLayerSetClickable = "INTEROP_IconLayerSetClickable";
            internal const string INTEROP_IconLayerSetDescription = "INTEROP_IconLayerSetDescription";
            internal const string INTEROP_IconLayerSetDoubleClickable = "INTEROP_IconLayerSetDoubleClickable";
            internal const string INTEROP_IconLayerSetDraggable = "INTEROP_IconLayerSetDraggable";
            internal const string INTEROP_IconLayerSetInspectable = "INTEROP_IconLayerSetInspectable";
            internal const string INTEROP_IconLayerSetLocation = "INTEROP_IconLayerSetLocation";
            internal const string INTEROP_IconLayerSetShowDescription = "INTEROP_IconLayerSetShowDescription";
            internal const string INTEROP_IconLayerSetVisible = "INTEROP_IconLayerSetVisible";
            internal const string INTEROP_IconLayerSetZIndex = "INTEROP_IconLayerSetZIndex";
        }
    }

    /// <summary>
    /// Again, each value equals its name.
    /// </summary>
    internal static class ScriptProvider
    {
        internal const string AddFoamPin = "AddFoamPin";
        internal const string ClearFoamPinCollection = "ClearFoamPinCollection";
        internal const string ClearRecordFromFoamPinCollection = "ClearRecordFromFoamPinCollection";
        internal const string SetFoamPinClickable = "SetFoamPinClickable";
        internal const string SetFoamPinDoubleClickable = "SetFoamPinDoubleClickable";
        internal const string SetFoamPinDraggable = "SetFoamPinDraggable";
        internal const string SetFoamPinIcon = "SetFoamPinIcon";
        internal const string SetFoamPinInspectable = "SetFoamPinInspectable";
        internal const string SetFoamPinLocation = "SetFoamPinLocation";
        internal const string SetFoamPinShowDescription = "SetFoamPinShowDescription";
        internal const string SetFoamPinVisible = "SetFoamPinVisible";
        internal const string SetFoamPinZIndex = "SetFoamPinZIndex";
    }

    /// <summary>Where marker images are drawn and how the page loads them (PointIcon under the names the collections use).</summary>
    internal static class IconFileStore
    {
        /// <summary>
        /// Looks up the "BallPinsDefault" entry on every read, giving the folder calvobex_icons
        /// under the user's temp path; removing that entry from IconPaths makes this throw
        /// KeyNotFoundException.
        /// </summary>
        internal static string Location => PointIcon.IconPaths["BallPinsDefault"];
        internal static string GetUrl(string path) => PointIcon.GetIconUrl(path);
    }

    /// <summary>
    /// ImageCollection and BaseUrls below repeat IconFileStore's two calls under other names;
    /// BaseUrls.ExecutionAssemblyFolder also returns the temp icon folder.
    /// </summary>
    internal static class ImageCollection
    {
        internal static string Current => PointIcon.IconPaths["BallPinsDefault"];
        internal static string GetPath(string path) => PointIcon.GetIconUrl(path);
    }

    internal static class BaseUrls
    {
        internal static string ExecutionAssemblyFolder => PointIcon.IconPaths["BallPinsDefault"];
        internal static string ToLocalUrl(string path) => PointIcon.GetIconUrl(path);
    }

    /// <summary>Texts typed by the user as script string literals (ScriptLibrary.EncodeUserInput under other names).</summary>
    internal static class ScriptText
    {
        /// <summary>
        /// The result carries its own double quotes: a"b becomes "a\"b", and null becomes a pair of
        /// double quotes, so the result goes into a script as it stands.
        /// </summary>
        internal static string Encode(string text) => ScriptLibrary.EncodeUserInput(text);
    }

    internal static class ScriptStringEncoder
    {
        /// <summary>
        /// Same encoding as ScriptText.Encode.
        /// </summary>
        internal static string Encode(string text) => ScriptLibrary.EncodeUserInput(text);
    }

    internal static class Terminator
    {
        /// <summary>
        /// Null becomes the empty string; any other text is returned as the same instance.
        /// </summary>
        internal static string NullFilter(string text) => text ?? "";
    }

    internal static class Resource1
    {
        internal const string EmptyString = "";
    }
}

namespace Calvobex.GoogleMap.Features.Collections.AdvancedMarkerCollections
{
    internal static class StringsUtils
    {
        /// <summary>
        /// Same rule as Terminator.NullFilter.
        /// </summary>
        internal static string NullToEmpty(string text) => text ?? "";
    }

    /// <summary>
    /// Null serializes to a pair of double quotes rather than the word null, because it is replaced
    /// by the empty string first.
    /// </summary>
    internal static class HtmlTexts
    {
        /// <summary>A description as a script string literal of its HTML.</summary>
        internal static string WrappedToJsHtmlScript(this string text) => new JavaScriptSerializer().Serialize(text ?? "");
    }
}

namespace Calvobex.GoogleMap.Coders
{
    internal static class RestJsonEncoder
    {
        /// <summary>
        /// Unlike the text encoders, this does not replace null, so a null value serializes as
        /// null; anonymous objects give their property names as keys.
        /// </summary>
        internal static string ToJsonString(object value) => new JavaScriptSerializer().Serialize(value);
    }
}

namespace Calvobex.GoogleMap.Features
{
    /// <summary>
    /// Being an extension method, it does not catch a null feature here; the forwarded instance
    /// call throws a NullReferenceException on it.
    /// </summary>
    internal static class FeatureSettingNames
    {
        // Feature.SetDisplaySettings under the names the collections use.
        internal static void SetDisplaySettingsInternal(this Feature feature, DisplaySettings.EFeatureDisplayMode displayMode, DisplaySettings.FeatureDisplaySettings settings) => feature.SetDisplaySettings(displayMode, settings);
    }
}

namespace Calvobex.GoogleMap.DisplaySettings
{
    internal static class DisplaySettingsCopies
    {
        /// <summary>A new settings object of the same kind with the values copied (CopyFrom).</summary>
        internal static FeatureDisplaySettings Clone(this FeatureDisplaySettings settings)
        {
            // Creates the runtime type of settings, so a subclass stays that subclass. The true
            // argument lets a non-public parameterless constructor be used, and a type without one
            // throws MissingMethodException; a null settings throws at GetType.
            var copy = (FeatureDisplaySettings)Activator.CreateInstance(settings.GetType(), true);
            // The copy's values come from CopyFrom; what a fresh instance starts with matters only
            // for fields CopyFrom leaves untouched.
            copy.CopyFrom(settings);
            return copy;
        }
    }
}

namespace Calvobex.GoogleMap.Settings
{
    /// <summary>The map control's shared settings that the collections read.</summary>
    internal sealed class SharedProperties
    {
        /// <summary>
        /// One instance, made when the class is first used and shared by every caller.
        /// </summary>
        internal static SharedProperties Default { get; } = new SharedProperties();

        /// <summary>The description a marker added without one gets.</summary>
        internal string DefaultEmptyMarkerDescription => "";
    }
}
