/*
 * Keeps layer-wide marker options for a layer of foam pins and pushes each change down to every
 * pin in its FoamPinCollection. Each setter first stores the value in its backing field, then
 * loops over the collection by index and calls the matching per-item setter. Only pins already in
 * the collection at that moment are updated. The constructor sets default display settings and
 * defaults, then creates the collection with this layer as its owner.
 */
using Calvobex.GoogleMap.DisplaySettings;
using Calvobex.GoogleMap.DisplaySettings.Markers;
using Calvobex.GoogleMap.Features.Collections.MarkerCollections;
using System.Diagnostics;

namespace Calvobex.GoogleMap.FeatureLayers.MarkerLayers
{
    public sealed class FoamPinLayer : FeatureLayer
    {
        private bool showDescription;
        /// <summary>
        /// Setting true or false updates the stored flag and then every current pin's description
        /// flag, one index at a time.
        /// </summary>
        public bool ShowDescription
        {
            set
            {
                showDescription = value;
                for (int i = 0; i < Collection.Count; i++)
                    Collection.SetShowDescription(i, value);
            }
            get => showDescription;
        }

        private bool inspectable;
        public bool Inspectable
        {
            set
            {
                inspectable = value;

                for (int i = 0; i < Collection.Count; i++)
                    Collection.SetInspectable(i, value);
            }
            get => inspectable;
        }

        private bool clickable;
        public bool Clickable
        {
            set
            {
                clickable = value;

                for (int i = 0; i < Collection.Count; i++)
                    Collection.SetClickable(i, value);
            }
        }

        private bool doubleClickable;
        public bool DoubleClickable
        {
            set
            {
                doubleClickable = value;

                for (int i = 0; i < Collection.Count; i++)
                    Collection.SetDoubleClickable(i, value);
            }
            get => doubleClickable;
        }

        private bool visible;
        public override bool Visible
        {
            set
            {
                visible = value;

                for (int i = 0; i < Collection.Count; i++)
                    Collection.SetVisible(i, value);
            }
        }

        private int zIndex = 0;
        public int ZIndex
        {
            set
            {
                // Negative values are ignored without error: setting -1 leaves both the stored
                // zIndex and every pin's z-index unchanged.
                if (value < 0)
                    return;

                zIndex = value;
                for (int i = 0; i < Collection.Count; i++)
                    Collection.SetZIndex(i, value);
            }
            get => zIndex;
        }

        private bool draggable;
        public bool Draggable
        {
            set
            {
                draggable = value;
                for (int i = 0; i < Collection.Count; i++)
                    Collection.SetDraggable(i, value);
            }
        }

        public FoamPinDisplaySettings DisplaySettings
        {
            set
            {
                // A null value is ignored, so the previously copied Normal settings stay in place.
                if (value is null)
                    return;

                CopyDisplaySettings(DisplayModeOption.Normal, value);

                // The layer copies the given settings for Normal mode first, then each pin is
                // passed null for that mode rather than the object that was supplied.
                for (int i = 0; i < Collection.Count; i++)
                    Collection.SetDisplaySettings(i, DisplayModeOption.Normal, null);
            }
        }

        public FoamPinDisplaySettings HighlightDisplaySettings
        {
            set
            {
                if (value is null)
                    return;

                // Same order as the Normal setter, applied to the Highlighted mode.
                CopyDisplaySettings(DisplayModeOption.Highlighted, value);

                for (int i = 0; i < Collection.Count; i++)
                    Collection.SetDisplaySettings(i, DisplayModeOption.Highlighted, null);
            }
        }


        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private FoamPinCollection collection;
        public FoamPinCollection Collection { get => collection; private set => collection = value; }

        internal FoamPinLayer(MapServiceBase containingMap, string displayName, object item = null) : base(containingMap, FeatureLayerTypeOption.FoamPinLayer, displayName, item)
        {
            // The Highlighted default differs from the Normal default only by its light blue fill.
            SetDisplaySettings(DisplayModeOption.Highlighted, new FoamPinDisplaySettings { FillColor = CalvobexColor.LightBlue });

            SetDisplaySettings(DisplayModeOption.Normal, new FoamPinDisplaySettings());

            // The backing fields are assigned directly instead of through the setters, because
            // those setters read Collection.Count and Collection is still null until it is created
            // below.
            showDescription = true;
            inspectable = true;
            clickable = true;
            doubleClickable = true;
            visible = true;
            zIndex = 0;
            Collection = new FoamPinCollection(this);
            draggable = false;
        }
    }
}
