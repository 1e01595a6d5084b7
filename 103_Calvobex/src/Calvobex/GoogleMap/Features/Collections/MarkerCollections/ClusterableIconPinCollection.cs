/*
 * Keeps the icon pins of one clusterable pin layer in a list, in insertion order, and lets callers
 * edit them by index. Each public edit hands the whole collection to a MarkerClusterExtensions
 * helper and then refreshes the layer's Source. The exception is a negative z-index, which is
 * rejected before either step runs. The description, icon and options setters call
 * RefreshIconPinDisplay for the index first, and only then write the new values onto the pin.
 */
using System.Collections.Generic;
using Calvobex.GoogleMap.FeatureLayers.MarkerLayers;
using Calvobex.GoogleMap.Features.Markers;
using Calvobex.Infrastructure;
using Calvobex.GoogleMap.DisplaySettings;
using Calvobex.GoogleMap.DisplaySettings.Markers;

namespace Calvobex.GoogleMap.Features.Collections.MarkerCollections
{
    public sealed class ClusterableIconPinCollection : FeatureCollectionBase
    {
        /// <summary>
        /// The owning layer, whose Source is refreshed after edits.
        /// </summary>
        internal ClusterableIconPinLayer PinLayer { get; private set; }
        /// <summary>
        /// Backing list that the indexer and Count read directly.
        /// </summary>
        internal List<IconPin> Pins { get; private set; }

        /// <summary>
        /// Starts with an empty pin list, and only code in the same assembly can create one.
        /// </summary>
        internal ClusterableIconPinCollection(ClusterableIconPinLayer layer)
        {
            LogHelper.Trace("ClusterableIconPinCollection.ClusterableIconPinCollection");
            PinLayer = layer;
            Pins = new List<IconPin>();
        }

        #region --- Indexer / Count ---
        /// <summary>
        /// Reads Pins directly, so an index below zero or at or above Count throws
        /// ArgumentOutOfRangeException.
        /// </summary>
        public IconPin this[int i]
        {
            get 
            {
                LogHelper.Debug("ClusterableIconPinCollection.this[" + i.ToString() + "]");
                return Pins[i];
            }
        }

        public int Count
        {
            get 
            {
                LogHelper.Debug("ClusterableIconPinCollection.Count");
                return Pins.Count;
            }
        }

        #endregion Indexer

        #region --- Add(マーカー追加) ---
        /// <summary>
        /// The pin goes in through the extension helper rather than Pins.Add, and the source is
        /// refreshed afterwards.
        /// </summary>
        public void Add(IconPin pin)
        {
            LogHelper.Trace("ClusterableIconPinCollection.Add");
            MarkerClusterExtensions.AddIconPin(this, pin);
            PinLayer.Source.Refresh();
        }
        #endregion Add

        #region --- SetOptions ---
        public void SetDescription(int index, string description)
        {
            LogHelper.Trace("ClusterableIconPinCollection.SetDescription(" + index.ToString() + ")");
            // RefreshIconPinDisplay runs with this index before the new description is written, so
            // the index must be valid for both the helper and Pins.
            MarkerClusterExtensions.RefreshIconPinDisplay(this, index);
            Pins[index].Description = description;
            PinLayer.Source.Refresh();
        }

        public void SetIcon(int index, IconPinOption icon)
        {
            LogHelper.Trace("ClusterableIconPinCollection.SetIcon(" + index.ToString() + ")");
            MarkerClusterExtensions.RefreshIconPinDisplay(this, index);
            Pins[index].Icon = icon;
            PinLayer.Source.Refresh();
        }

        /// <summary>
        /// Replaces the description, the icon, and both the normal (Nml) and highlight (Hl) display
        /// settings, with a single source refresh at the end.
        /// </summary>
        public void SetOptions(int index, string description, IconPinOption icon, IconPinDisplaySettings displaySettings, IconPinDisplaySettings highlightDisplaySettings)
        {
            LogHelper.Trace("ClusterableIconPinCollection.SetOptions(" + index.ToString() + ")");
            MarkerClusterExtensions.RefreshIconPinDisplay(this, index);
            Pins[index].Description = description;
            Pins[index].Icon = icon;
            Pins[index].SetDisplaySettings(DisplayModeOption.Nml, displaySettings);
            Pins[index].SetDisplaySettings(DisplayModeOption.Hl, highlightDisplaySettings);
            PinLayer.Source.Refresh();
        }
        #endregion 

        #region --- Remove ---
        public void Remove(int index)
        {
            MarkerClusterExtensions.RemoveIconPin(this, index);
            PinLayer.Source.Refresh();
        }
        #endregion Remove

        #region --- Propertyの設定(ダブルタッププロパティ) ---
        public void SetDoubleClickable(int index, bool doubleClickable)
        {
            LogHelper.Trace("ClusterableIconPinCollection.SetDoubleClickable(" + index.ToString() + ")");

            // ダブルタッププロパティ
            MarkerClusterExtensions.SetPinDoubleClickable(this, index, doubleClickable);
            PinLayer.Source.Refresh();
        }
        #endregion
        #region --- Propertyの設定(表示非表示プロパティ） ---

        /// <summary>
        /// Applies one enabled flag to every pin through the helper, then refreshes once.
        /// </summary>
        internal void SetEnabled(bool enabled)
        {
            LogHelper.Trace("ClusterableIconPinCollection.set_IsVisible(" + enabled.ToString() + ")");

            MarkerClusterExtensions.SetAllPinsEnabled(this, enabled);
            PinLayer.Source.Refresh();
        }

        public void SetVisible(int index, bool visible)
        {
            LogHelper.Trace("ClusterableIconPinCollection.SetVisible(" + index.ToString() + ")");

            // 表示非表示プロパティ
            MarkerClusterExtensions.SetPinVisible(this, index, visible);
            PinLayer.Source.Refresh();
        }
        #endregion

        #region --- Propertyの設定(Zインデックス) ---

        /// <summary>
        /// Negative positions return without any call. Other values go to the SetPinZIndex overload
        /// that takes no pin index, and no source refresh follows.
        /// </summary>
        internal void SetPosition(int position)
        {
            LogHelper.Trace("HashtableIconPin.get_ZIndex()");

            if (position < 0)
            {
                return;
            }
            MarkerClusterExtensions.SetPinZIndex(this, position);
        }

        /// <summary>
        /// A negative zIndex is ignored: SetZIndex(2, -1) returns before the helper or the refresh
        /// runs, so pin 2 keeps its z-index.
        /// </summary>
        public void SetZIndex(int index, int zIndex)
        {
            LogHelper.Trace("ClusterableIconPinCollection.SetZIndex(" + index.ToString() + ")");

            if (zIndex < 0)
            {
                return;
            }
            MarkerClusterExtensions.SetPinZIndex(this, index, zIndex);
            PinLayer.Source.Refresh();
        }
        #endregion
    }
}
