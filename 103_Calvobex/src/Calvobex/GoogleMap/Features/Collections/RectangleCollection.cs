using System.Collections.Generic;

using Calvobex.GoogleMap.FeatureLayers;
using Calvobex.GoogleMap.DisplaySettings;

namespace Calvobex.GoogleMap.Features.Collections
{
    /// <summary>
    /// Represents a collection of Rectangles
    /// </summary>
    public sealed class RectangleCollection : FeatureCollectionBase
    {
        /// <summary>
        /// This layer is set once in the constructor and every change made through this collection
        /// is sent to it.
        /// </summary>
        private readonly RectangleLayer rectangleLayer;
        /// <summary>
        /// The position of a rectangle in this list is the index that every public method takes.
        /// </summary>
        private readonly List<Rectangle> rectangles;

        internal RectangleLayer OwnerLayer => rectangleLayer;
        internal List<Rectangle> Rectangles => rectangles;
        /// <summary>
        /// Initializes a new instance of Rectangle Collection.
        /// </summary>
        internal RectangleCollection(RectangleLayer rectangleLayer)
        {
            this.rectangleLayer = rectangleLayer;
            this.rectangles = new List<Rectangle>();
        }

        #region Public Methods
        /// <summary>
        ///  The number of rectangles
        /// </summary>
        public int Count => rectangles.Count;

        /// <summary>
        /// Add rectangles to the collection
        /// </summary>
        /// <param name="rectangle">The rectangle to be added to  collection</param>
        public void Add(Rectangle rectangle)
        {
            // Every public method first calls UpdateLayers on the layer's source and only then
            // changes a rectangle, so the map is brought up to date before the change is passed
            // on.
            rectangleLayer.Source.UpdateLayers();
            RectangleCollectionExtensions.AddRectangle(this, rectangle);
        }
        /// <summary>
        /// Add rectangles to the collection
        /// </summary>
        /// <param name="rectangle">The rectangle to be added to layer</param> 
        /// <param name="displayMode">The display mode of the rectangle.</param>
        /// <param name="displaySettings"> The display settings of the rectangle.</param>
        /// <param name="highlightDisplaySettings"> The display settings of the highlighted rectangle.</param>
        public void Add(Rectangle rectangle, DisplayModeOption displayMode, RectangleDisplaySettings displaySettings, RectangleDisplaySettings highlightDisplaySettings)
        {
            rectangleLayer.Source.UpdateLayers();
            // The display mode and both settings are set before AddRectangle runs, so the
            // rectangle is drawn with its chosen look from the first frame rather than being
            // updated again after it appears.
            rectangle.DisplayMode = displayMode;

            // Default and highlighted settings are kept apart, and the display mode picks which of
            // the two the map shows.
            rectangle.SetDisplaySettings(DisplayModeOption.Default, displaySettings);
            rectangle.SetDisplaySettings(DisplayModeOption.Highlighted, highlightDisplaySettings);

            RectangleCollectionExtensions.AddRectangle(this, rectangle);
        }
        /// <summary>
        /// Sets the display settings of the rectangle.
        /// </summary>
        /// <param name="rectangleIndex">The index of the rectangle.</param>
        /// <param name="displayMode">The display mode of the rectangle.</param>
        /// <param name="displaySettings">The display settings.</param>
        public void SetDisplaySettings(int rectangleIndex, DisplayModeOption displayMode, RectangleDisplaySettings displaySettings)
        {
            rectangleLayer.Source.UpdateLayers();
            // The index points into the list, so an index below zero or not less than Count makes
            // List throw before the map is updated.
            rectangles[rectangleIndex].SetDisplaySettings(displayMode, displaySettings);
            // Only the rectangle at this index is sent to the map again once its settings have
            // changed.
            RectangleCollectionExtensions.UpdateRectangle(this, rectangleIndex);
        }

        /// <summary>
        /// Removes the rectangle specified by index of collection
        /// </summary>
        /// <param name="rectangleIndex">The rectangle index</param>
        public void Remove(int rectangleIndex)
        {
            rectangleLayer.Source.UpdateLayers();
            // Removing a rectangle moves every later rectangle down one index, so indexes held
            // from before the removal may refer to a different rectangle.
            RectangleCollectionExtensions.RemoveRectangle(this, rectangleIndex);
        }
        /// <summary>
        /// Sets the inspectable property of the rectangle.
        /// </summary>
        /// <param name="rectangleIndex">The index of the rectangle.</param>
        /// <param name="inspectable">Whether the rectangle should be inspectable</param>
        public void SetInspectable(int rectangleIndex, bool inspectable)
        {
            rectangleLayer.Source.UpdateLayers();
            RectangleCollectionExtensions.SetInspectable(this, rectangleIndex, inspectable);
        }
        /// <summary>
        /// Sets the double clickable property of the rectangle.
        /// </summary>
        /// <param name="rectangleIndex">The index of the rectangle.</param>
        /// <param name="doubleClickable"> Whether the rectangle should be double clickable</param>
        public void SetDoubleClickable(int rectangleIndex, bool doubleClickable)
        {
            rectangleLayer.Source.UpdateLayers();
            RectangleCollectionExtensions.SetDoubleClickable(this, rectangleIndex, doubleClickable);
        }
        /// <summary>
        /// Sets the visible property of the rectangle.
        /// </summary>
        /// <param name="rectangleIndex">The index of the rectangle.</param>
        /// <param name="visible">Whether the rectangle should be visible</param>
        public void SetVisible(int rectangleIndex, bool visible)
        {
            rectangleLayer.Source.UpdateLayers();
            RectangleCollectionExtensions.SetVisible(this, rectangleIndex, visible);
        }
        /// <summary>
        /// Sets the ZIndex property of the rectangle.
        /// </summary>
        /// <param name="rectangleIndex">The index of the rectangle.</param>
        /// <param name="zIndex">The z-index of the rectangle.</param>
        public void SetZIndex(int rectangleIndex, int zIndex)
        {
            rectangleLayer.Source.UpdateLayers();
            // A negative z-index is ignored without an error and leaves the stacking order as it
            // was, although UpdateLayers has already run.
            if (zIndex >= 0)
            {
                RectangleCollectionExtensions.SetZIndex(this, rectangleIndex, zIndex);
            }
        }

        /// <summary>
        /// Sets the editable property of the rectangle.
        /// </summary>
        /// <param name="rectangleIndex">The index of the rectangle.</param>
        /// <param name="editable"> Whether the rectangle should be editable</param>
        public void SetEditable(int rectangleIndex, bool editable)
        {
            rectangleLayer.Source.UpdateLayers();
            RectangleCollectionExtensions.SetEditable(this, rectangleIndex, editable);
        }
        #endregion Public Methods 
    }

}
