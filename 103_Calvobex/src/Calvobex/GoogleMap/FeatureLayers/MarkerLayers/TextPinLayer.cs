using Calvobex.GoogleMap.DisplaySettings;
using Calvobex.GoogleMap.DisplaySettings.Markers;
using Calvobex.GoogleMap.Events;
using Calvobex.GoogleMap.Features.Collections.MarkerCollections;

namespace Calvobex.GoogleMap.FeatureLayers.MarkerLayers
{
    /// <summary>
    /// A layer of text pins that stores one value per setting and copies each change to every pin
    /// in its collection, so pins added later are not touched by these setters.
    /// </summary>
    public sealed class TextPinLayer : FeatureLayer
    {
        private bool _showDescription;
        private bool _inspectable;
        private bool _clickable;
        private bool _doubleClickable;
        private bool _visible;
        private int _zIndex;
        private bool _draggable;
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private TextPinCollection _collection;

        /// <summary>
        /// Gets or sets a value indicating whether description is to be shown for each marker
        /// </summary>
        public bool ShowDescription {get => _showDescription;set 
				{_showDescription = value;
			// The loop runs over the current count, so an empty collection only updates the stored
			// value.
			for (var i = 0; i < this.Collection.Count; i++) 
			{
				Collection.SetShowDescription(i, value);
			}
			}}
        /// <summary>
        /// Sets a value indicating whether this textPinLayer is inspectable.
        /// </summary>
        public bool Inspectable {set 
				{_inspectable = value;
			for (var i = 0; i < this.Collection.Count; i++) 
			{
				Collection.SetInspectable(i, value);
			}
			}}
        /// <summary>
        /// Gets or sets a value indicating whether this marker is clickable.
        /// </summary>
        public bool Clickable {get => _clickable;set 
				{_clickable = value;
			for (var i = 0; i < this.Collection.Count; i++) 
			{
				Collection.SetClickable(i, value);
			}
			}}
        /// <summary>
        /// Gets or sets a value indicating whether this marker is double clickable.
        /// </summary>
        public bool DoubleClickable {get => _doubleClickable;set 
				{_doubleClickable = value;
			for (var i = 0; i < this.Collection.Count; i++) 
			{
				Collection.SetDoubleClickable(i, value);
			}
			}}
        /// <summary>
        /// Gets or sets a value indicating whether this marker is visible.
        /// </summary>
        public override bool Visible {get => _visible;set 
				{_visible = value;
			for (var i = 0; i < this.Collection.Count; i++) 
			{
				Collection.SetVisible(i, value);
			}
			}}
        /// <summary>
        /// Gets or sets the z index.
        /// </summary>
        /// <value>The z index.</value>
        public int ZIndex {get => _zIndex;set 
				{if (value < 0) return;
			// The stored value is written before the loop, so each pin gets the same value that
			// the getter returns.
			_zIndex = value;
			for (var i = 0; i < Collection.Count; i++)
			{
				Collection.SetZIndex(i, value);
			}
			}}
        /// <summary>
        /// Gets or sets a value indicating whether this marker is draggable.
        /// </summary>
        public bool Draggable {get => _draggable;set 
				{_draggable = value;
			for (var i = 0; i < this.Collection.Count; i++) 
			{
				Collection.SetDraggable(i, value);
			}
			}}
        /// <summary>
        /// Sets the display settings.
        /// </summary>
        /// <value>The display settings.</value>
        public TextPinDisplaySettings DisplaySettings {set 
				{ if (value == null) return;
			// The layer's standard settings are replaced before the loop, so each pin call happens
			// after the layer already holds the new values. A null value is ignored and leaves
			// both unchanged.
			CopyDisplaySettings(DisplayModeOption.Standard, value);
			for (var i = 0; i < this.Collection.Count; i++) 
			{
				// Pins receive null here rather than the supplied object.
				Collection.SetDisplaySettings(i, DisplayModeOption.Standard, null);
			}
			}}
        /// <summary>
        /// Gets or sets the mouse-over (hover)/highlighted display settings.
        /// </summary>
        /// <value>
        /// The hover display settings.
        /// </value>
        public TextPinDisplaySettings HighlightDisplaySettings {get => GetDisplaySettings(DisplayModeOption.Highlighted) as TextPinDisplaySettings;set 
				{ if (value == null) return;
			// Same order as the standard settings: the layer copy is updated first, then each pin
			// is called.
			CopyDisplaySettings(DisplayModeOption.Highlighted, value);
			for (var i = 0; i < this.Collection.Count; i++) 
			{
				Collection.SetDisplaySettings(i, DisplayModeOption.Highlighted, null);
			}
			}}
        /// <summary>
        /// Assigned only in the constructor, so callers cannot swap the collection.
        /// </summary>
        public TextPinCollection Collection {get => _collection;private set => _collection = value;}

        /// <summary>
        /// Every setter reads Collection, which stays null until the last line of this constructor.
        /// The defaults are therefore written to the fields directly and not through the
        /// properties.
        /// </summary>
        internal TextPinLayer(MapServiceBase gMapControl, string name, object tag= null)
            : base(gMapControl, FeatureLayerTypeOption.TextPin, name, tag)
        {
            _showDescription = true;
            _inspectable = true;
            _clickable = true;
            _doubleClickable = true;
            _visible = true;
            _zIndex = 0;
            _draggable = false;
            SetDisplaySettings(DisplayModeOption.Standard , new TextPinDisplaySettings());
            // The highlighted default differs from the standard one only by its light blue fill.
            SetDisplaySettings(DisplayModeOption.Highlighted,new TextPinDisplaySettings { FillColor = CalvobexColor.LightBlue });
            Collection = new TextPinCollection(this);
        }
    }
}
