/*
 * Exposes five public events for clusterable map icons: mouse out, click, double click, drag start
 * and ongoing drag. Each event has explicit add and remove accessors that combine handlers into
 * its own delegate field of the class, and raising code in the class invokes whatever that field
 * holds.
 */
using System;

using Newtonsoft.Json;
using Newtonsoft.Json.Linq;

using Calvobex.GoogleMap.Marker;
using Calvobex.GoogleMap.Geometries;
using Calvobex.GoogleMap.Support.Internals;
using Calvobex.GoogleMap.Exceptions;
using Calvobex.GoogleMap.FeatureLayers.MarkerLayers;
using Calvobex.GoogleMap.FeatureLayers.Options;
using Calvobex.GoogleMap.FeatureLayers.Options.ZoomLevel;
using Calvobex.GoogleMap.FeatureLayers.GeometryLayers;
using Calvobex.GoogleMap.FeatureLayers.Events;
using Calvobex.GoogleMap.FeatureLayers.FeatureCollection;
using Calvobex.GoogleMap.DisplaySettings.ContextMenu;
using Calvobex.GoogleMap.Json.Converters;
using Calvobex.GoogleMap.Clusters;
using Calvobex.GoogleMap.Geometries.CircleGeometries;
using Calvobex.GoogleMap.Marker.GoogleDefaultSymbol;
using Calvobex.GoogleMap.Marker.Popups;
using Calvobex.GoogleMap.Clusters.Renderers;
using Calvobex.GoogleMap.Marker.SymbolColoring;
using Calvobex.GoogleMap.DisplayConditions.Enumerations;
using Calvobex.GoogleMap.DisplaySettings.Toggling;
using Calvobex.GoogleMap.DisplaySettings.GUI;

namespace Calvobex.GoogleMap.FeatureLayers.Collections
{
    public sealed partial class FeatureLayerCollection
    {

#region LayerEvent

#region IconMouseEvent

        //滑鼠移出
        public event EventHandler<FeatureMouseEventArgs> ClusterableIconMouseOut
        {
            // Mouse-out handlers are stored in FeatureMouseHandler04, not in a field named after
            // the event; adding the same handler twice makes it run twice per raise.
            add { FeatureMouseHandler04 += value; }
            // Removal drops only the last matching subscription, and removing a handler that was
            // never added leaves the field unchanged.
            remove { FeatureMouseHandler04 -= value; }
        }
        //滑鼠點擊
        public event EventHandler<FeatureMouseClickEventArgs> ClusterableIconMouseClick
        {
            // Click subscribers are kept apart from double-click ones, so a handler that wants
            // both must subscribe to each event.
            add { clusterableIconMouseClickHandler += value; }
            remove { clusterableIconMouseClickHandler -= value; }
        }
        //滑鼠連點兩下
        public event EventHandler<FeatureMouseDoubleClickEventArgs> ClusterableIconMouseDoubleClick
        {
            add { clusterableIconMouseDoubleClickHandler += value; }
            remove { clusterableIconMouseDoubleClickHandler -= value; }
        }
        //拖曳開始
        public event EventHandler<FeatureDragEventArgs> ClusterableIconDragStart
        {
            // Drag start and ongoing drag share FeatureDragEventArgs but use separate fields, so a
            // handler added here does not receive the drag notifications.
            add { clusterableIconDragStartHandler += value; }
            remove { clusterableIconDragStartHandler -= value; }
        }
        //拖曳中
        public event EventHandler<FeatureDragEventArgs> ClusterableIconDrag
        {
            add { clusterableIconDragHandler += value; }
            remove { clusterableIconDragHandler -= value; }
        }

#endregion


#endregion
    }
}
