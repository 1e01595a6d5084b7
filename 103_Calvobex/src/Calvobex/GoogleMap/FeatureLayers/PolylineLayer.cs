/*
 * Keeps layer-wide switches and display settings for a set of polylines, and passes each change on
 * to every polyline in its collection. Each flag setter first stores the value in its field, then
 * walks the collection by index and calls the matching per-item setter. The two display-setting
 * setters copy the given settings into the base layer under the NORMAL or HIGHLIGHTED mode, then
 * pass null to every item for that mode. The constructor creates the collection before any setter
 * can run, so the setters' loops find a non-null collection.
 */
using Calvobex.GoogleMap.Events;
using Calvobex.GoogleMap.Features.Collections;
using Calvobex.GoogleMap.DisplaySettings;
using Calvobex.GoogleMap;
using System.Diagnostics;

namespace Calvobex.GoogleMap.FeatureLayers
{
    public sealed class PolylineLayer : FeatureLayer
    {
        #region Variables

        private bool _Inspectable;
        private bool _Clickable;
        private bool _DoubleClickable;
        private bool _Visible;
        private int _ZIndex;
        private bool _Draggable;
        private bool _Editable;

        /// <summary>
        /// The collection is hidden from debugger variable views; the Collection property still
        /// exposes it.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private PolylineCollection _Collection;

        #endregion

        #region Properties

        public bool Inspectable
        {
            get { return _Inspectable; }
            set
            {
                _Inspectable = value;
                // Count is read on each pass, so with three polylines, setting false calls
                // SetInspectable with false for indexes 0, 1 and 2.
                for (int i = 0; i < Collection.Count; i++)
                    Collection.SetInspectable(i, value);
            }
        }

        public bool Clickable
        {
            get { return _Clickable; }
            set
            {
                _Clickable = value;
                for (int i = 0; i < Collection.Count; i++)
                    Collection.SetClickable(i, value);
            }
        }

        public bool DoubleClickable
        {
            set
            {
                _DoubleClickable = value;
                for (int i = 0; i < Collection.Count; i++)
                    Collection.SetDoubleClickable(i, value);
            }
        }

        public override bool Visible
        {
            get { return _Visible; }
            set
            {
                _Visible = value;
                for (int i = 0; i < Collection.Count; i++)
                    Collection.SetVisible(i, value);
            }
        }

        public int ZIndex
        {
            set
            {
                // A negative value is dropped: setting -1 leaves both the field and every
                // polyline's z-index unchanged.
                if (value < 0)
                    return;
                _ZIndex = value;

                for (int i = 0; i < Collection.Count; i++)
                    Collection.SetZIndex(i, value);
            }
        }

        public bool Draggable
        {
            set
            {
                _Draggable = value;
                for (int i = 0; i < Collection.Count; i++)
                    Collection.SetDraggable(i, value);
            }
        }

        public bool Editable
        {
            get { return _Editable; }
            set
            {
                _Editable = value;
                for (int i = 0; i < Collection.Count; i++)
                    Collection.SetEditable(i, value);
            }
        }

        public PolylineDisplaySettings DisplaySettings
        {
            // The as cast yields null if the stored NORMAL settings are not a
            // PolylineDisplaySettings.
            get { return GetDisplaySettings(DisplayModeOption.NORMAL) as PolylineDisplaySettings; }
            set
            {
                // A null value is ignored, so the current settings stay in place for the layer and
                // its items.
                if (value == null)
                    return;
                CopyDisplaySettings(DisplayModeOption.NORMAL, value);

                // The layer copy is stored first, then each polyline receives null for the NORMAL
                // mode.
                for (int i = 0; i < Collection.Count; i++)
                    Collection.SetDisplaySettings(i, DisplayModeOption.NORMAL, null);
            }
        }

        public PolylineDisplaySettings HighlightDisplaySettings
        {
            set
            {
                if (value == null)
                    return;
                CopyDisplaySettings(DisplayModeOption.HIGHLIGHTED, value);

                for (int i = 0; i < Collection.Count; i++)
                    Collection.SetDisplaySettings(i, DisplayModeOption.HIGHLIGHTED, null);
            }
        }

        public PolylineCollection Collection
        {
            get { return _Collection; }
            private set { _Collection = value; }
        }

        #endregion

        #region Constructor

        /// <summary>
        /// New layers start inspectable, clickable, double-clickable and visible, at z-index 0,
        /// with dragging and editing off.
        /// </summary>
        internal PolylineLayer(MapServiceBase map, string Name, object Tag = null) :
            base(map, FeatureLayerTypeOption.POLYLINE, Name, Tag)
        {
            _Inspectable = true;
            _Clickable = true;
            _DoubleClickable = true;
            _Visible = true;
            _ZIndex = 0;
            Collection = new PolylineCollection(this);
            _Draggable = false;
            _Editable = false;

            SetDisplaySettings(DisplayModeOption.NORMAL, new PolylineDisplaySettings());
            // The highlighted set starts from default settings, with only its stroke color changed
            // to light blue.
            SetDisplaySettings(DisplayModeOption.HIGHLIGHTED, new PolylineDisplaySettings()
            {
                StrokeColor = CalvobexColor.LightBlue
            });
        }
        #endregion
    }
}
