/*
 * A rectangle feature layer that holds layer-wide settings (inspect, click, double-click,
 * visibility, z-order, drag, edit and display styles) and pushes each change to every rectangle in
 * its collection. Each setter stores the value in a field, then walks Collection by index and
 * calls the matching per-item setter. The constructor fills in defaults and creates the collection
 * bound to this layer. Display styles are copied into the base layer for one display mode, and
 * then each rectangle gets null for that mode.
 */
using System;
using System.Diagnostics;
using Calvobex.GoogleMap.DisplaySettings;
using Calvobex.GoogleMap.Features.Collections;

namespace Calvobex.GoogleMap.FeatureLayers
{
    public sealed class RectangleLayer
        : FeatureLayer
    {
        /// <summary>
        /// These fields back the layer-level values. The getters return them and do not read
        /// anything back from the rectangles. Clickable and DoubleClickable have setters only, so
        /// their fields can only be written.
        /// </summary>
        private bool inspectable;
        private bool clickable;
        private bool doubleClickable;
        private bool visible;
        private int zIndex;
        private bool draggable;
        private bool editable;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private RectangleCollection rectangles;
        public bool Inspectable
        {
            get { return inspectable; }
            set
            {
                inspectable = value;
                // With an empty collection, the loop does nothing and only the field changes.
                for (int i = 0; i < Collection.Count; i++)
                {
                    Collection.SetInspectable(i, value);
                }
            }
        }
        public bool Clickable
        {
            set
            {
                clickable = value;
                for (int i = 0; i < Collection.Count; i++)
                {
                    Collection.SetClickable(i, value);
                }
            }
        }
        public bool DoubleClickable
        {
            set
            {
                doubleClickable = value;
                for (int i = 0; i < Collection.Count; i++)
                {
                    Collection.SetDoubleClickable(i, value);
                }
            }
        }
        public override bool Visible
        {
            get { return visible; }
            set
            {
                visible = value;
                for (int i = 0; i < Collection.Count; i++)
                {
                    Collection.SetVisible(i, value);
                }
            }
        }
        public int ZIndex
        {
            get { return zIndex; }
            set
            {
                // A negative value is silently ignored. For example, setting -1 while zIndex is 0
                // leaves it at 0 and touches no rectangle.
                if (value < 0)
                {
                    return;
                }
                zIndex = value;
                for (int i = 0; i < Collection.Count; i++)
                {
                    Collection.SetZIndex(i, value);
                }
            }
        }
        public bool Draggable
        {
            get { return draggable; }
            set
            {
                draggable = value;
                for (int i = 0; i < Collection.Count; i++)
                {
                    Collection.SetDraggable(i, value);
                }
            }
        }
        public bool Editable
        {
            get { return editable; }
            set
            {
                editable = value;
                for (int i = 0; i < Collection.Count; i++)
                {
                    Collection.SetEditable(i, value);
                }
            }
        }
        public RectangleDisplaySettings DisplaySettings
        {
            // The cast uses `as`, so the getter yields null if the stored NORMAL settings are not
            // RectangleDisplaySettings.
            get { return GetDisplaySettings(DisplayModeOption.NORMAL) as RectangleDisplaySettings; }
            set 
            { 
                // Null is ignored, so the current NORMAL settings and the rectangles stay as they
                // are.
                if (value == null)
                {
                    return;
                }
                // The value is copied into the layer's NORMAL settings before any rectangle is
                // updated. Each rectangle is then passed null for NORMAL rather than the value
                // itself.
                CopyDisplaySettings(DisplayModeOption.NORMAL, value);
                for (int i = 0; i < Collection.Count; i++ )
                {
                    Collection.SetDisplaySettings(i, DisplayModeOption.NORMAL, null); 
                }
            }
        }
        public RectangleDisplaySettings HighlightDisplaySettings
        {
            set 
            {
                if (value == null)
                {
                    // As with DisplaySettings, null leaves the current HIGHLIGHT settings
                    // unchanged. This property has no getter.
                    return;
                }
                CopyDisplaySettings(DisplayModeOption.HIGHLIGHT, value);
                for (int i = 0; i < Collection.Count; i++)
                {
                    Collection.SetDisplaySettings(i, DisplayModeOption.HIGHLIGHT, null); 
                }
            }
        }
        public RectangleCollection Collection
        {
            get
            {
                return rectangles;
            }
            private set
            {
                // The setter is private and is only assigned in the constructor.
                rectangles = value;
            }
        }
        /// <summary>
        /// The defaults are: clickable, double-clickable, inspectable and visible are true; zIndex
        /// is 0; draggable and editable are false. The highlight style uses a green stroke with a
        /// light green fill.
        /// </summary>
        internal RectangleLayer(MapServiceBase apiManager, string name, Object tag = null)
            : base(apiManager, FeatureLayerTypeOption.RECTANGLE, name, tag)
        {
            clickable = true;
            SetDisplaySettings(DisplayModeOption.HIGHLIGHT, new RectangleDisplaySettings()
            {
                StrokeColor = CalvobexColor.Green,
                FillColor = CalvobexColor.LightGreen
            });
            SetDisplaySettings(DisplayModeOption.NORMAL, new RectangleDisplaySettings());
            zIndex = 0;
            visible = true;
            // Both display modes are set before the collection is created, and the collection
            // receives this layer as its owner.
            Collection = new RectangleCollection(this);
            inspectable = true;
            doubleClickable = true;
            editable = false;
            draggable = false;
        }
    }
}
