/*
 * Holds the text pins of one clusterable layer and keeps that layer's source in step with them.
 * Each public change first goes through the static helpers in
 * ClusterableTextPinCollectionExtensions, which receive this collection and usually an index. It
 * then calls Layer.Source.Refresh once, so a batch of n changes causes n refreshes. The display
 * mode, description and text setters write the pin property directly and then ask a helper to
 * refresh that single pin. The other setters hand the whole change to a helper.
 */
using System.Collections.Generic;
using Calvobex.GoogleMap.DisplaySettings;
using Calvobex.GoogleMap.DisplaySettings.Markers;
using Calvobex.GoogleMap.FeatureLayers.MarkerLayers;
using Calvobex.GoogleMap.Features.Markers;

namespace Calvobex.GoogleMap.Features.Collections.MarkerCollections
{
	/// <summary>
	///     This class represents a collection of TextPin markers.
	/// </summary>
	public sealed class ClusterableTextPinCollection : FeatureCollectionBase
	{
		/// <summary>
		/// The constructor is internal, so collections are only created inside the assembly for a
		/// given layer. The pin list starts empty, so Count is 0 until the first Add.
		/// </summary>
		internal ClusterableTextPinCollection(ClusterableTextPinLayer layer)
		{
			Layer = layer;
            Pins = new List<TextPin>();
        }

        internal ClusterableTextPinLayer Layer { get; private set; }

        internal List<TextPin> Pins { get; private set; }

        /// <summary>
        /// Gives read-only access by position. An index outside 0 to Count-1 throws from the
        /// underlying List.
        /// </summary>
        public TextPin this[int i]
        {
            get { return Pins[i]; }
        }

        public int Count
        {
            get { return Pins.Count; }
        }

        public void Add(TextPin pin)
        {
            ClusterableTextPinCollectionExtensions.AddPin(this, pin);
            Layer.Source.Refresh();
        }

        /// <summary>
        /// The Off settings get the plain look and the On settings get the highlight look. Both
        /// settings and the mode are set on the pin before AddPin runs, so the pin already carries
        /// them when it is passed to the helper.
        /// </summary>
        public void Add(TextPin pin, DisplayModeOption displayMode, TextPinDisplaySettings displaySettings, TextPinDisplaySettings highlightDisplaySettings)
        {
            pin.DisplayMode = displayMode;
            pin.SetDisplaySettings(DisplayModeOption.Off, displaySettings);
            pin.SetDisplaySettings(DisplayModeOption.On, highlightDisplaySettings);
            ClusterableTextPinCollectionExtensions.AddPin(this, pin);
            Layer.Source.Refresh();
        }

        public void SetDisplayMode(int index, DisplayModeOption displayMode)
        {
            // If the index is out of range, Pins[index] throws before the helper or Refresh runs,
            // so nothing is updated. SetDescription and SetText behave the same way.
            Pins[index].DisplayMode = displayMode;
            ClusterableTextPinCollectionExtensions.RefreshTextPin(this, index);
            Layer.Source.Refresh();
        }

        public void SetDescription(int index, string description)
        {
            Pins[index].Description = description;
            ClusterableTextPinCollectionExtensions.RefreshTextPin(this, index);
            Layer.Source.Refresh();
        }

        public void SetText(int index, string text)
        {
            Pins[index].Text = text;
            ClusterableTextPinCollectionExtensions.RefreshTextPin(this, index);
            Layer.Source.Refresh();
        }

        public void SetLocation(int index, double lat, double lng)
        {
            ClusterableTextPinCollectionExtensions.SetPinLocation(this, index, lat, lng);
            Layer.Source.Refresh();
        }

        public void Remove(int index)
        {
            ClusterableTextPinCollectionExtensions.RemovePin(this, index);
            Layer.Source.Refresh();
        }

        public void SetClickable(int index, bool clickable)
        {
            ClusterableTextPinCollectionExtensions.SetPinClickable(this, index, clickable);
            Layer.Source.Refresh();
        }

        public void SetDoubleClickable(int index, bool doubleClickable)
        {
            ClusterableTextPinCollectionExtensions.SetPinDoubleClickable(this, index, doubleClickable);
            Layer.Source.Refresh();
        }

        /// <summary>
        /// Applies to the whole collection rather than to one index. Because it is internal, only
        /// code in the assembly can toggle it.
        /// </summary>
        internal void SetDisplayModeChangedEnabled(bool enabled)
        {
            ClusterableTextPinCollectionExtensions.SetDisplayModeChangedEnabled(this, enabled);
            Layer.Source.Refresh();
        }

        public void SetVisible(int index, bool visible)
        {
            ClusterableTextPinCollectionExtensions.SetPinVisible(this, index, visible);
            Layer.Source.Refresh();
        }

        public void SetDraggable(int index, bool draggable)
        {
            ClusterableTextPinCollectionExtensions.SetPinDraggable(this, index, draggable);
            Layer.Source.Refresh();
        }

        public void SetShowDescription(int index, bool showDescription)
        {
            ClusterableTextPinCollectionExtensions.SetPinShowDescription(this, index, showDescription);
            Layer.Source.Refresh();
        }
    }
}
