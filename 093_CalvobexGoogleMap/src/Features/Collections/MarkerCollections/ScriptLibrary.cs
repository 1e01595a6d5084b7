// The page's functions that the marker collections call and the marker images they show (the page-script layer is
// not in the repository; written from the callers). Each template takes the layer id first, then the values.
using System;
using System.Collections.Generic;
using System.IO;
using System.Web.Script.Serialization;

namespace Calvobex.GoogleMap.Features.Collections.MarkerCollections
{
    internal sealed class ScriptLibrary
    {
        internal const string EmptyString = "";

        /// <summary>A text typed by the user as a script string literal (quotes, backslashes, tags escaped).</summary>
        internal static string EncodeUserInput(string text) => new JavaScriptSerializer().Serialize(text ?? "");

        internal string MarkerLayerAddBallPin => "cgm.markers.add('{0}', 'BallPin', {1}, {2}, '{3}', {4}, {5}, {6}, {7}, {8}, {9}, {10}, {11});";
        internal string MarkerLayerBallPinSetDisplaySettings => "cgm.markers.setIcon('{0}', {1}, '{2}', {3});";
        internal string MarkerLayerSetLocation => "cgm.markers.setLocation('{0}', {1}, {2}, {3});";
        internal string MarkerLayerRemoveAt => "cgm.markers.removeAt('{0}', {1});";
        internal string MarkerRemoveAll => "cgm.markers.removeAll('{0}');";
        internal string MarkerSetInspectable => "cgm.markers.set('{0}', {1}, 'inspectable', {2});";
        internal string MarkerSetClickable => "cgm.markers.set('{0}', {1}, 'clickable', {2});";
        internal string MarkerSetDoubleClickable => "cgm.markers.set('{0}', {1}, 'doubleClickable', {2});";
        internal string MarkerSetVisible => "cgm.markers.set('{0}', {1}, 'visible', {2});";
        internal string MarkerSetZIndex => "cgm.markers.set('{0}', {1}, 'zIndex', {2});";
        internal string MarkerSetDraggable => "cgm.markers.set('{0}', {1}, 'draggable', {2});";
        internal string BallPinsSetShowDescription => "cgm.markers.set('{0}', {1}, 'showDescription', {2});";
    }

    internal static class PointIcon
    {
        /// <summary>The folder each marker kind's images are drawn into ("BallPinsDefault" …).</summary>
        internal static readonly Dictionary<string, string> IconPaths = new Dictionary<string, string>
        {
            { "BallPinsDefault", Path.Combine(Path.GetTempPath(), "calvobex_icons") },
        };

        /// <summary>The image file as the page loads it (file:///…).</summary>
        internal static string GetIconUrl(string iconPath) => new Uri(Path.GetFullPath(iconPath)).AbsoluteUri;
    }
}
