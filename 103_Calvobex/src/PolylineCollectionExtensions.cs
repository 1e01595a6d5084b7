/*
 * Extension methods that keep a polyline collection's local list and the map script in step. Each
 * method changes the local Polyline objects and sends a matching named command through the layer's
 * Source, passing the layer Id and, for existing polylines, their list index. The script is
 * therefore addressed by position, so the order of Polylines must match the order in which
 * commands were sent. Adding and restyling both resolve display settings the same way: the
 * feature's own settings first, then the layer's.
 */
using System;
using Calvobex.GoogleMap.DisplaySettings;
using Calvobex.GoogleMap.FeatureLayers;
using Calvobex.GoogleMap.Features;
using Calvobex.GoogleMap.Features.Collections;
using Calvobex.GoogleMap.GeoData.Extensions;
using Calvobex.GoogleMap.Styles;

internal static class PolylineCollectionExtensions
{
    #region Methodos
    /// <summary>
    /// Resolves the stroke settings, asks the script to draw the line, then appends the feature, so
    /// the new polyline's index equals the list Count before the call.
    /// </summary>
    internal static void AddPolyline(this PolylineCollection theCollection, Polyline theFeature)
    {
        // Settings on the feature for its current DisplayMode take priority over those on the
        // layer.
        PolylineDisplaySettings theDisplayMode= theFeature.GetDisplaySettings(theFeature.DisplayMode);
        if (theDisplayMode == null)
        {
            // The layer's settings are only used when the feature has none for this mode; the cast
            // yields null when the layer holds some other settings type.
            theDisplayMode= theCollection.Layer.GetDisplaySettings(theFeature.DisplayMode) as PolylineDisplaySettings;
        }

        // Exactly one of these casts succeeds for an arrow or dash style; both are null for any
        // other style.
        var theArrowLineOptions = theDisplayMode.Style as LineArrowStyle;
        var theDashLineOptions = theDisplayMode.Style as LineDashStyle;

        // Styles that are neither arrow nor dash are rejected before any command is sent or any
        // list change is made.
        if (theArrowLineOptions == null && theDashLineOptions == null)
        {
            throw new Exception("Missing Request for icon file! ");
        }

        // The colour is sent as a single "color:" prefixed text, followed by the RGB string from
        // the converter.
        string theColor = "color:"+ ColorHexConverter.ToRgbString(theDisplayMode.StrokeColor);
        bool isArrowLine = theArrowLineOptions != null;
        // Every occurrence of "{Lat=" is removed from the encoded path. For example, "{Lat=1,
        // Lng=2}" becomes "1, Lng=2}".
        var theCoordinates = PathExtensions.EncodePath(theFeature.Path).Replace("{Lat=", "");

        // Only the arrow command carries the arrow option as an extra integer between the
        // coordinates and the colour. The dash commands use the shorter argument list.
        if(isArrowLine)
            ((FeatureLayer)theCollection.Layer).Source.ExecuteStringAsync("addPolyline", new object[] {
                theCollection.Layer.Id,
                theCoordinates ,
                (int)theArrowLineOptions.Option,
                theColor,
                theDisplayMode.StrokeOpacity,
                theDisplayMode.StrokeWeight,
                theCollection.Layer.Inspectable,
                theCollection.Layer.Clickable,
                theCollection.Layer.DoubleClickable,
                theCollection.Layer.Visible,
                theCollection.Layer.ZIndex,
                theCollection.Layer.Draggable,
                theCollection.Layer.Editable
            });
        else if((int)theDashLineOptions.Option == 1)
            ((FeatureLayer)theCollection.Layer).Source.ExecuteStringAsync("addPolyline", new object[] {
                theCollection.Layer.Id,
                theCoordinates ,
                theColor,
                theDisplayMode.StrokeOpacity,
                theDisplayMode.StrokeWeight,
                theCollection.Layer.Inspectable,
                theCollection.Layer.Clickable,
                theCollection.Layer.DoubleClickable,
                theCollection.Layer.Visible,
                theCollection.Layer.ZIndex,
                theCollection.Layer.Draggable,
                theCollection.Layer.Editable
            });
        else
            ((FeatureLayer)theCollection.Layer).Source.ExecuteStringAsync("addPolyline", new object[] {
                theCollection.Layer.Id,
                theCoordinates ,
                theColor,
                theDisplayMode.StrokeOpacity,
                theDisplayMode.StrokeWeight,
                theCollection.Layer.Inspectable,
                theCollection.Layer.Clickable,
                theCollection.Layer.DoubleClickable,
                theCollection.Layer.Visible,
                theCollection.Layer.ZIndex,
                theCollection.Layer.Draggable,
                theCollection.Layer.Editable
            });

        // The feature is appended only after the command is issued, so a throw above leaves the
        // list unchanged.
        theCollection.Polylines.Add(theFeature);
    }

    /// <summary>
    /// The setters below update the local Polyline at theIndex before sending the command for the
    /// same index. An out-of-range index throws from the list indexer, so no command is sent.
    /// </summary>
    internal static void SetPolylineClickable(this PolylineCollection theCollection, int theIndex, bool IsClikable)
    {   theCollection.Polylines[theIndex].Clickable=IsClikable;
        ((FeatureLayer)theCollection.Layer).Source.ExecuteStringAsync("PolylineSetClickable", new object[] { theCollection.Layer.Id, theIndex, IsClikable });
    }

    internal static void SetPolylineVisible(this PolylineCollection theCollection, int theIndex, bool IsVisible)
    {   theCollection.Polylines[theIndex].Visible=IsVisible;
        ((FeatureLayer)theCollection.Layer).Source.ExecuteStringAsync("PolylineSetVisible", new object[] { theCollection.Layer.Id, theIndex, IsVisible });
    }

    internal static void SetPolylineEditable(this PolylineCollection theCollection, int theIndex, bool IsEditable)
    {   theCollection.Polylines[theIndex].Editable=IsEditable;
        ((FeatureLayer)theCollection.Layer).Source.ExecuteStringAsync("PolylineSetEditable", new object[] { theCollection.Layer.Id, theIndex, IsEditable });
    }

    internal static void SetPolylineZIndex(this PolylineCollection theCollection, int theIndex, int theNewIndex)
    {   theCollection.Polylines[theIndex].ZIndex=theNewIndex;
        ((FeatureLayer)theCollection.Layer).Source.ExecuteStringAsync("PolylineSetZIndex", new object[] { theCollection.Layer.Id, theIndex, theNewIndex });
    }

    /// <summary>
    /// The path is stored unencoded on the feature, while the script receives the same
    /// "{Lat="-stripped encoding that AddPolyline uses.
    /// </summary>
    internal static void SetPolylinePath(this PolylineCollection theCollection, int theIndex, Calvobex.GoogleMap.GeoData.Path thePath)
    {   theCollection.Polylines[theIndex].Path=thePath;
        string thePathString = PathExtensions.EncodePath(thePath).Replace("{Lat=", "");
        ((FeatureLayer)theCollection.Layer).Source.ExecuteStringAsync("PolylineSetPath", new object[] { theCollection.Layer.Id, theIndex, thePathString });
    }

    /// <summary>
    /// Re-reads the polyline's current display settings and resends only the stroke values (colour,
    /// opacity and weight) plus the arrow option, without touching the layer flags.
    /// </summary>
    internal static void UpdatePolylineStyle(this PolylineCollection theCollection, int theIndex)
    {
        Polyline theFeature=theCollection.Polylines[theIndex];
        PolylineDisplaySettings theDisplayMode= theFeature.GetDisplaySettings(theFeature.DisplayMode);
        if (theDisplayMode == null)
        {
            theDisplayMode= theCollection.Layer.GetDisplaySettings(theFeature.DisplayMode) as PolylineDisplaySettings;
        }
        var theArrowLineOptions = theDisplayMode.Style as LineArrowStyle;
        var theDashLineOptions = theDisplayMode.Style as LineDashStyle;

        if (theArrowLineOptions == null && theDashLineOptions == null)
        {
            throw new Exception("Missing Request for icon file! ");
        }
        string theColor = "color:"+ ColorHexConverter.ToRgbString(theDisplayMode.StrokeColor);

        // This follows the same branch split as AddPolyline, so an arrow style keeps its option as
        // the third argument after the id and index.
        if(theArrowLineOptions != null)
            ((FeatureLayer)theCollection.Layer).Source.ExecuteStringAsync("PolylineSetColor", new object[] {
                theCollection.Layer.Id,
                theIndex,
                (int)theArrowLineOptions.Option,
                theColor,
                theDisplayMode.StrokeOpacity,
                theDisplayMode.StrokeWeight });
        else if((int)theDashLineOptions.Option == 1)
            ((FeatureLayer)theCollection.Layer).Source.ExecuteStringAsync("PolylineSetColor", new object[] {
                theCollection.Layer.Id,
                theIndex,
                theColor,
                theDisplayMode.StrokeOpacity,
                theDisplayMode.StrokeWeight });
        else
            ((FeatureLayer)theCollection.Layer).Source.ExecuteStringAsync("PolylineSetColor", new object[] {
                theCollection.Layer.Id,
                theIndex,
                theColor,
                theDisplayMode.StrokeOpacity,
                theDisplayMode.StrokeWeight });
    }

    /// <summary>
    /// Removes the polyline at theIndex both locally and in the script. Later polylines shift down
    /// by one on both sides, so their indices stay aligned.
    /// </summary>
    internal static void RemovePolylineAt(this PolylineCollection theCollection, int theIndex)
    {
        // Clear runs before RemoveAt, because after removal the index would refer to the next
        // polyline.
        theCollection.Polylines[theIndex].Clear();
        theCollection.Polylines.RemoveAt(theIndex);
        ((FeatureLayer)theCollection.Layer).Source.ExecuteStringAsync("PolylineRemoveAt", new object[] { theCollection.Layer.Id, theIndex });
    }
    #endregion
}
