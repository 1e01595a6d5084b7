/*
 * Keeps the ordered list of Icon markers that belong to one IconLayer and offers index-based
 * operations on them. Every public change first calls VerifyAccess on the layer's Source. It then
 * either edits the Icon directly or passes the collection and an index to
 * IconCollectionExtensions, which does the work.
 */
namespace Calvobex.GoogleMap.Features.Collections.MarkerCollections
{
    using System.Collections.Generic;
    using Calvobex.GoogleMap.DisplaySettings;
    using Calvobex.GoogleMap.DisplaySettings.Markers;
    using Calvobex.GoogleMap.FeatureLayers.MarkerLayers;
    using Calvobex.GoogleMap.Features.Markers;

    public sealed class IconCollection : FeatureCollectionBase
    {
        /// <summary>
        /// Reads straight from Icons, so an index outside 0..Count-1 throws
        /// ArgumentOutOfRangeException.
        /// </summary>
        public Icon this[int index] { get { return Icons[index]; } }

        public int Count { get { return Icons.Count; } }

        internal IconLayer Layer { get; private set; }

        internal List<Icon> Icons { get; private set; }

        /// <summary>
        /// The list starts empty, so Count is 0 until Add is called; the layer is kept for the
        /// access check that every method makes.
        /// </summary>
        internal IconCollection(IconLayer iconLayer)
        {
            Layer = iconLayer;
            Icons = new List<Icon>();
        }

        public void Add(Icon icon)
        {
            Layer.Source.VerifyAccess();
            IconCollectionExtensions.AddMarker(this, icon);
        }

        /// <summary>
        /// The display mode and both settings are set on the icon before AddMarker runs, so the
        /// marker is added with them in place; displaySettings fills the NonHighlighted slot and
        /// highlightDisplaySettings the Highlighted one.
        /// </summary>
        public void Add(Icon icon, DisplayModeOption displayMode, IconDisplaySettings displaySettings, IconDisplaySettings highlightDisplaySettings)
        {
            Layer.Source.VerifyAccess();
            icon.DisplayMode = displayMode;
            icon.SetDisplaySettings(DisplayModeOption.NonHighlighted, displaySettings);
            icon.SetDisplaySettings(DisplayModeOption.Highlighted, highlightDisplaySettings);
            IconCollectionExtensions.AddMarker(this, icon);
        }

        public void SetDisplayMode(int iconIndex, DisplayModeOption displayMode)
        {
            Layer.Source.VerifyAccess();
            // The icon is changed before UpdateMarkerLabel, so the refresh runs once the new mode
            // is set; a bad index throws here, before any refresh.
            Icons[iconIndex].DisplayMode = displayMode;
            IconCollectionExtensions.UpdateMarkerLabel(this, iconIndex);
        }

        public void SetDescription(int iconIndex, string description)
        {
            Layer.Source.VerifyAccess();
            // The same order as SetDisplayMode: the description is stored first, then the label is
            // updated for that index.
            Icons[iconIndex].Description = description;
            IconCollectionExtensions.UpdateMarkerLabel(this, iconIndex);
        }

        public void Remove(int iconIndex)
        {
            Layer.Source.VerifyAccess();
            IconCollectionExtensions.RemoveMarker(this, iconIndex);
        }

        public void RemoveAll()
        {
            Layer.Source.VerifyAccess();
            IconCollectionExtensions.ClearMarkers(this);
        }

        public void SetInspectable(int iconIndex, bool inspectable)
        {
            Layer.Source.VerifyAccess();
            IconCollectionExtensions.SetMarkerInspectable(this, iconIndex, inspectable);
        }

        public void SetClickable(int iconIndex, bool clickable)
        {
            Layer.Source.VerifyAccess();
            IconCollectionExtensions.SetMarkerClickable(this, iconIndex, clickable);
        }

        public void SetDoubleClickable(int iconIndex, bool doubleClickable)
        {
            Layer.Source.VerifyAccess();
            IconCollectionExtensions.SetMarkerDoubleClickable(this, iconIndex, doubleClickable);
        }

        public void SetVisible(int iconIndex, bool visible)
        {
            Layer.Source.VerifyAccess();
            IconCollectionExtensions.SetMarkerVisible(this, iconIndex, visible);
        }

        public void SetZIndex(int iconIndex, int zIndex)
        {
            Layer.Source.VerifyAccess();
            // Negative values are dropped silently after the access check: SetZIndex(0, -1)
            // changes nothing, while 0 and up pass through.
            if (zIndex < 0) return;
            IconCollectionExtensions.SetMarkerZIndex(this, iconIndex, zIndex);
        }

        public void SetDraggable(int iconIndex, bool draggable)
        {
            Layer.Source.VerifyAccess();
            IconCollectionExtensions.SetMarkerDraggable(this, iconIndex, draggable);
        }
    }
}
