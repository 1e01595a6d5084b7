namespace Calvobex.GoogleMap.Features.Collections
{
    using Calvobex.GoogleMap.DisplaySettings;
    using Calvobex.GoogleMap.FeatureLayers;
    using System.Collections.Generic;

    /// <summary>
    /// Represents a collection of polyline overlays in a <see cref="GoogleMap"/>.
    /// </summary>
    /// <seealso cref="GoogleMap"/>
    /// <seealso cref="Polyline"/>
    /// <seealso cref="PolylineLayer"/>
    public sealed class PolylineCollection : FeatureCollectionBase
    {
        private PolylineLayer polylineLayer;

        private List<Polyline> polylines;

        /// <summary>
        /// Every change in this collection first checks the state of this layer's source and then
        /// goes through this layer.
        /// </summary>
        internal PolylineLayer Layer
        {
            get => this.polylineLayer;
            private set => this.polylineLayer = value;
        }

        internal List<Polyline> Polylines
        {
            get => this.polylines;
            private set => this.polylines = value;
        }

        /// <summary>
        /// The collection starts empty and stays bound to the given layer for its whole life.
        /// </summary>
        internal PolylineCollection(PolylineLayer polylineLayer)
        {
            this.Polylines = new List<Polyline>();

            this.Layer = polylineLayer;
        }

        #region Methods

        /// <summary>
        /// Gets the polyline at the given index.
        /// </summary>
        /// <param name="i">An integer representing the position of a polyline in this collection.</param>
        /// 
        /// <returns>
        /// The <see cref="Polyline"/> value at the given index.
        /// </returns>
        /// 
        /// <seealso cref="Polyline"/>
        public Polyline this[int i] => this.Polylines[i];

        /// <summary>
        /// Gets the count of polylines in this collection.
        /// </summary>
        /// 
        /// <value>
        /// An integer representing the number of polylines in this collection.
        /// </value>
        public int Count => this.Polylines.Count;

        /// <summary>
        /// Adds the `polyline` <see cref="Polyline"/> to this collection.
        /// </summary>
        /// 
        /// <param name="polyline">The <see cref="Polyline"/> to add to the collection.</param>
        /// <param name="displayMode">The <see cref="DisplayModeOption"/> assigned to the `polyline`.</param>
        /// <param name="displaySettings">The settings to apply to the `polyline` when it is drawn.</param>
        /// <param name="highlightDisplaySettings">The settings to apply to the `polyline` when it is drawn with highlighting.</param>
        /// 
        /// <seealso cref="Polyline"/>
        /// <seealso cref="PolylineCollection.Remove(int)"/>
        /// <seealso cref="DisplayModeOption"/>
        /// <seealso cref="PolylineDisplaySettings"/>
        public void Add(Polyline polyline, DisplayModeOption displayMode, PolylineDisplaySettings displaySettings, PolylineDisplaySettings highlightDisplaySettings)
        {
            ((FeatureLayer)this.Layer).Source.VerifyState();

            // The display mode is set before the polyline is handed to the layer, so it is first
            // drawn with the chosen mode.
            polyline.DisplayMode = displayMode;

            // The normal style is stored under Managed and the highlighted style under Unmanaged,
            // so SetDisplaySettings with Unmanaged later replaces the highlighted style.
            polyline.SetDisplaySettings(DisplayModeOption.Managed, displaySettings);

            polyline.SetDisplaySettings(DisplayModeOption.Unmanaged, highlightDisplaySettings);

            PolylineCollectionExtensions.AddPolyline(this, polyline);
        }

        public void SetDisplaySettings(int polylineIndex, DisplayModeOption displayMode, PolylineDisplaySettings displaySettings)
        {
            ((FeatureLayer)this.Layer).Source.VerifyState();

            // The style is stored on the polyline before the layer is asked to redraw it, so the
            // redraw reads the new settings; an index out of range throws from the list before the
            // layer is called.
            this.Polylines[polylineIndex].SetDisplaySettings(displayMode, displaySettings);
            PolylineCollectionExtensions.UpdatePolylineStyle(this, polylineIndex);
        }

        public void SetDisplayMode(int polylineIndex, DisplayModeOption displayMode)
        {
            ((FeatureLayer)this.Layer).Source.VerifyState();

            // The mode is stored first, then the layer redraws the polyline's style from it.
            this.Polylines[polylineIndex].DisplayMode = displayMode;
            PolylineCollectionExtensions.UpdatePolylineStyle(this, polylineIndex);
        }

        /// <summary>
        /// Removes the polyline at the specified index from the collection.
        /// </summary>
        /// 
        /// <param name="polylineIndex">The zero-based index of the polyline to remove.</param>
        /// 
        /// <seealso cref="PolylineCollection.Add(Polyline, DisplayModeOption, PolylineDisplaySettings, PolylineDisplaySettings)"/>
        public void Remove(int polylineIndex)
        {
            ((FeatureLayer)this.Layer).Source.VerifyState();

            // Indexes of the polylines after the removed one shift down by one, so callers holding
            // indexes must adjust them.
            PolylineCollectionExtensions.RemovePolylineAt(this, polylineIndex);
        }

        public void SetClickable(int polylineIndex, bool clickable)
        {
            ((FeatureLayer)this.Layer).Source.VerifyState();

            // Only the layer is called here; the polyline object itself is not changed by this
            // class.
            PolylineCollectionExtensions.SetPolylineClickable(this, polylineIndex, clickable);
        }

        public void SetDoubleClickable(int polylineIndex, bool doubleClickable)
        {
            ((FeatureLayer)this.Layer).Source.VerifyState();

            PolylineCollectionExtensions.SetPolylineDoubleClickable(this, polylineIndex, doubleClickable);
        }

        public void SetVisible(int polylineIndex, bool visible)
        {
            ((FeatureLayer)this.Layer).Source.VerifyState();

            PolylineCollectionExtensions.SetPolylineVisible(this, polylineIndex, visible);
        }

        public void SetZIndex(int polylineIndex, int zIndex)
        {
            ((FeatureLayer)this.Layer).Source.VerifyState();

            // A negative z-index is dropped without error or notice, so the polyline keeps its
            // current stacking order.
            if (zIndex < 0)
            {
                return;
            }

            PolylineCollectionExtensions.SetPolylineZIndex(this, polylineIndex, zIndex);
        }

        #endregion
    }
}
