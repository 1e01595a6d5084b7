using System.Collections.Generic;
using Calvobex.GoogleMap.DisplaySettings;
using Calvobex.GoogleMap.DisplaySettings.Markers;
using Calvobex.GoogleMap.FeatureLayers;
using Calvobex.GoogleMap.FeatureLayers.MarkerLayers;
using Calvobex.GoogleMap.Features.Markers;

namespace Calvobex.GoogleMap.Features.Collections.MarkerCollections
{
    /// <summary>
    /// Every public member calls VerifyAccess on the owning layer's source before touching the
    /// list, so calls must come from the thread that owns that source. Icons are addressed by
    /// position in Icons, so an index refers to a different icon after a Remove shifts later
    /// entries down.
    /// </summary>
    public sealed class ClusterableIconCollection : FeatureCollectionBase
    {
        /// <summary>
        /// This is the layer passed in at construction. It is never reassigned outside the
        /// constructor and is used both for the thread check and as the owner the extension methods
        /// act on.
        /// </summary>
        internal ClusterableIconLayer ClusterLayer { get; private set; }

        /// <summary>
        /// This is the backing list, kept in the same order as the markers on the layer.
        /// Index-based setters and the indexer read from it directly.
        /// </summary>
        internal List<Icon> Icons { get; private set; }

        /// <param name="layer">The ClusterableIconLayer that owns this collection.</param>
        internal ClusterableIconCollection(ClusterableIconLayer layer)
        {
            ClusterLayer = layer;
            Icons = new List<Icon>();
        }

        /// <param name="i">The index of the icon to get.</param>
        /// <exception cref="System.ArgumentOutOfRangeException"><paramref name="i" /> is
        /// greater than or equal to <see cref="Count" />, or
        /// <paramref name="i" /> is less than 0.</exception>
        public Icon this[int i]
        {
            get
            {
                // The list indexer supplies the ArgumentOutOfRangeException documented above,
                // since no separate bounds check is made.
                return Icons[i];
            }
        }

        /// <summary>
        /// Adds the specified icon.
        /// </summary>
        /// <param name="icon">The icon to add.</param>
        /// <exception cref="System.ArgumentNullException"><paramref name="icon" /> is
        /// <see langword="null" />.</exception>
        /// <exception cref="System.InvalidOperationException"> The
        /// <see cref="FeatureCollection.MaxNumberOfFeatures" />, has a value and adding it would take the collection over its limit.</exception>
        public void Add(Icon icon)
        {
            ((FeatureLayer)ClusterLayer).Source.VerifyAccess();
            // The limit check and the null check documented for this method happen inside
            // AddMarker, not here.
            ClusterableIconCollectionExtensions.AddMarker(this, icon);
        }

        /// <summary>
        /// Adds the specified icon to the clusterable collection with custom display settings.
        /// </summary>
        /// <param name="icon">The icon to add.</param>
        /// <param name="displayMode">When set to <see cref="DisplayModeOption.Normal" />, this collection uses the
        /// normal display settings. When set to <see cref="DisplayModeOption.Highlight" />, the collection uses the highlight settings.</param>
        /// <param name="displaySettings">The normal display settings to set on the icon.</param>
        /// <param name="highlightDisplaySettings">The highlight display settings to set on the icon.</param>
        /// <exception cref="System.ArgumentNullException"><paramref name="icon" />, <paramref name="displaySettings" />,
        /// or <paramref name="highlightDisplaySettings" /> is
        /// <see langword="null" />.</exception>
        /// <exception cref="System.InvalidOperationException">The <see cref="FeatureCollection.MaxNumberOfFeatures" />,
        /// has a value and adding it would take the collection over its limit.</exception>
        public void Add(Icon icon, DisplayModeOption displayMode, IconDisplaySettings displaySettings, IconDisplaySettings highlightDisplaySettings)
        {
            ((FeatureLayer)ClusterLayer).Source.VerifyAccess();
            // The display mode and both settings are assigned before AddMarker so the icon is
            // first rendered with them. Setting them after adding would need a separate refresh to
            // reach the map. If AddMarker then throws, for example because the collection is at
            // its limit, these values stay on the icon object anyway.
            icon.DisplayMode = displayMode;
            icon.SetDisplaySettings(DisplayModeOption.Normal, displaySettings);
            icon.SetDisplaySettings(DisplayModeOption.Highlight, highlightDisplaySettings);
            ClusterableIconCollectionExtensions.AddMarker(this, icon);
        }

        /// <summary>
        /// Sets the <see cref="DisplayMode" /> of the icon at the given index.
        /// </summary>
        /// <param name="index">The index of the icon to set.</param>
        /// <param name="displayMode">When set to <see cref="DisplayModeOption.Normal" />, this icon uses the
        /// normal display settings. When set to <see cref="DisplayModeOption.Highlight" />, the icon uses the highlight settings.</param>
        /// <exception cref="System.ArgumentOutOfRangeException"><paramref name="index" />
        /// is greater than or equal to <see cref="Count" />, or
        /// <paramref name="index" /> is less than 0.</exception>
        public void SetDisplayMode(int index, DisplayModeOption displayMode)
        {
            ((FeatureLayer)ClusterLayer).Source.VerifyAccess();
            // The mode is changed in the list first and the map is refreshed afterwards.
            // RefreshMarker reads the icon at this index, so the order matters; reversing it would
            // redraw the old mode.
            Icons[index].DisplayMode = displayMode;
            ClusterableIconCollectionExtensions.RefreshMarker(this, index);
        }

        /// <summary>
        /// Sets the options of the icon at the given index.
        /// </summary>
        /// <param name="index">The index of the icon to set.</param>
        /// <param name="description">(Optional) description of the icon to set, which can optionally be shown on a
        /// description window when the icon is clicked.</param>
        /// <param name="displaySettings">The normal display settings to set on the icon.</param>
        /// <param name="highlightDisplaySettings">The highlight display settings to set on the icon.</param>
        /// <exception cref="System.ArgumentOutOfRangeException"><paramref name="index" />
        /// is greater than or equal to <see cref="Count" />, or
        /// <paramref name="index" /> is less than 0.</exception>
        /// <exception cref="System.ArgumentNullException"><paramref name="displaySettings" />, or
        /// <paramref name="highlightDisplaySettings" /> is
        /// <see langword="null" />.</exception>
        /// <exception cref="System.ArgumentException"><paramref name="description" /> contains HTML formatting.</exception>
        public void SetOptions(int index, string description, IconDisplaySettings displaySettings, IconDisplaySettings highlightDisplaySettings)
        {
            ((FeatureLayer)ClusterLayer).Source.VerifyAccess();
            // All three properties are changed before a single RefreshMarker call, so the map
            // layer is redrawn once with the combined state. The Icons[index] lookup throws
            // ArgumentOutOfRangeException before anything changes when the index is invalid. If a
            // later setter throws on null settings, the earlier assignments on this icon remain
            // but the map is not refreshed.
            Icons[index].Description = description;
            Icons[index].SetDisplaySettings(DisplayModeOption.Normal, displaySettings);
            Icons[index].SetDisplaySettings(DisplayModeOption.Highlight, highlightDisplaySettings);
            ClusterableIconCollectionExtensions.RefreshMarker(this, index);
        }

        /// <summary>
        /// Sets the location of the icon at the given index.
        /// </summary>
        /// <param name="index">The index of the icon to set.</param>
        /// <param name="lat">The latitude of the icon location to set.</param>
        /// <param name="lng">The longitude of the icon location to set.</param>
        /// <exception cref="System.ArgumentOutOfRangeException"><paramref name="index" />
        /// is greater than or equal to <see cref="Count" />, or
        /// <paramref name="index" /> is less than 0.</exception>
        public void SetLocation(int index, double lat, double lng)
        {
            ((FeatureLayer)ClusterLayer).Source.VerifyAccess();
            // The location change and the map update are both delegated, so this method only adds
            // the thread check.
            ClusterableIconCollectionExtensions.SetLocation(this, index, lat, lng);
        }

        /// <summary>
        /// Removes the icon at the specified index from the collection.
        /// </summary>
        /// <param name="index">The index of the icon to remove.</param>
        /// <exception cref="System.ArgumentOutOfRangeException"><paramref name="index" />
        /// is less than 0.-or- <paramref name="index" /> is equal to or greater than <see cref="FeatureCollection.Count" />.</exception>
        public void Remove(int index)
        {
            ((FeatureLayer)ClusterLayer).Source.VerifyAccess();
            // After removal, every icon that came after index moves down by one position.
            ClusterableIconCollectionExtensions.RemoveMarker(this, index);
        }

        /// <summary>
        /// Sets the <see cref="Clickable" /> value of the icon at the given index.
        /// </summary>
        /// <param name="index">The index of the icon to set.</param>
        /// <param name="clickable">If <see langword="true" />, clicking this
        /// icon raises the MouseDown and MouseUp events.</param>
        /// <exception cref="System.ArgumentOutOfRangeException"><paramref name="index" />
        /// is greater than or equal to <see cref="Count" />, or
        /// <paramref name="index" /> is less than 0.</exception>
        public void SetClickable(int index, bool clickable)
        {
            ((FeatureLayer)ClusterLayer).Source.VerifyAccess();
            ClusterableIconCollectionExtensions.SetClickable(this, index, clickable);
        }

        /// <summary>
        /// Sets the <see cref="DoubleClickable" /> value of the icon at the given index.
        /// </summary>
        /// <param name="index">The index of the icon to set.</param>
        /// <param name="doubleClickable">If <see langword="true" />, double clicking this
        /// icon raises the MouseDoubleClick event.</param>
        /// <exception cref="System.ArgumentOutOfRangeException"><paramref name="index" />
        /// is greater than or equal to <see cref="Count" />, or
        /// <paramref name="index" /> is less than 0.</exception>
        public void SetDoubleClickable(int index, bool doubleClickable)
        {
            ((FeatureLayer)ClusterLayer).Source.VerifyAccess();
            ClusterableIconCollectionExtensions.SetDoubleClickable(this, index, doubleClickable);
        }

        /// <summary>
        /// Sets the z-index of every icon. A negative z-index is ignored and silently returns
        /// rather than throwing.
        /// </summary>
        internal void SetAllZIndex(int zIndex)
        {
            ((FeatureLayer)ClusterLayer).Source.VerifyAccess();
            bool isNegative = zIndex < 0;
            if (isNegative)
            {
                return;
            }
            ClusterableIconCollectionExtensions.SetZIndex(this, zIndex);
        }

        /// <summary>
        /// Sets the z-index of the icon at the given index.
        /// </summary>
        /// <param name="index">The index of the icon to set.</param>
        /// <param name="zIndex">The z-index value to set. A value less than 0 is ignored.</param>
        /// <exception cref="System.ArgumentOutOfRangeException"> <paramref name="index" />
        /// is greater than or equal to <see cref="Count" />, or
        /// <paramref name="index" /> is less than 0.</exception>
        public void SetZIndex(int index, int zIndex)
        {
            ((FeatureLayer)ClusterLayer).Source.VerifyAccess();
            // A negative z-index is dropped without touching the icon, so a call such as
            // SetZIndex(2, -1) leaves icon 2 at its previous stacking order. Because of this early
            // return, an out-of-range index is not checked either when zIndex is negative, and no
            // exception is raised for it in that case.
            bool isNegative = zIndex < 0;
            if (isNegative)
            {
                return;
            }
            ClusterableIconCollectionExtensions.SetZIndex(this, index, zIndex);
        }

        /// <summary>
        /// Sets the <see cref="Draggable" /> value of the icon at the given index.
        /// </summary>
        /// <param name="index">The index of the icon to set.</param>
        /// <param name="draggable">If <see langword="true" />, the icon location changes
        /// according to the mouse position if and only if the left mouse button is held down.</param>
        /// <exception cref="System.ArgumentOutOfRangeException"><paramref name="index" />
        /// is greater than or equal to <see cref="Count" />, or
        /// <paramref name="index" /> is less than 0.</exception>
        public void SetDraggable(int index, bool draggable)
        {
            ((FeatureLayer)ClusterLayer).Source.VerifyAccess();
            ClusterableIconCollectionExtensions.SetDraggable(this, index, draggable);
        }

        /// <summary>
        /// Sets whether the description of the icon at the given index is shown.
        /// </summary>
        /// <param name="index">The index of the icon to set.</param>
        /// <param name="showDescription">If <see langword="true" />, the description of the icon is shown.</param>
        /// <exception cref="System.ArgumentOutOfRangeException"><paramref name="index" />
        /// is greater than or equal to <see cref="Count" />, or
        /// <paramref name="index" /> is less than 0.</exception>
        public void SetShowDescription(int index, bool showDescription)
        {
            ((FeatureLayer)ClusterLayer).Source.VerifyAccess();
            ClusterableIconCollectionExtensions.SetShowDescription(this, index, showDescription);
        }
    }
}
