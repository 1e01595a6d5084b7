using Calvobex.GoogleMap.DisplaySettings;
using Calvobex.GoogleMap.DisplaySettings.Markers;
using Calvobex.GoogleMap.Events;
using Calvobex.GoogleMap.FeatureLayers.MarkerLayers;
using Calvobex.GoogleMap.Features.Markers;
using System.Collections.Generic;
using System.Diagnostics;

namespace Calvobex.GoogleMap.Features.Collections.MarkerCollections
{
    /// <summary>
    /// Collection of dot pins owned by one clusterable layer. Every public change ends by calling
    /// UpdateCollection on the layer source so the clusters are rebuilt.
    /// </summary>
    public sealed class ClusterableDotPinCollection : FeatureCollectionBase
    {
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private ClusterableDotPinLayer layer;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private List<DotPin> collection;

        #region プロパティ

        /// <summary>
        /// このコレクションが所属するレイヤを取得します。
        /// </summary>
        internal ClusterableDotPinLayer ClusterLayer
        {
            get { return this.layer; }
            private set { this.layer = value; }
        }

        /// <summary>
        /// コレクションの取得
        /// </summary>
        internal List<DotPin> Pins
        {
            get
            {
                // This returns the live list, not a copy. Changes made through it skip
                // UpdateCollection and are not shown until some other call refreshes the layer.
                return this.collection;
            }
            private set { this.collection = value; }
        }

        /// <summary>
        /// Read-only access by position. A bad index throws ArgumentOutOfRangeException.
        /// </summary>
        public DotPin this[int i]
        {
            get { return Pins[i]; }
        }

        public int Count
        {
            get { return Pins.Count; }
        }

        #endregion

        #region コンストラクタ

        internal ClusterableDotPinCollection(ClusterableDotPinLayer layer)
        {
            // The list starts empty, so Count is 0 until Add is called.
            this.Pins = new List<DotPin>();

            this.ClusterLayer = layer;
        }

        #endregion

        #region メソッド

        /// <summary>
        /// ドットピンをレイヤに追加します。
        /// </summary>
        /// <param name="pin"></param>
        public void Add(DotPin pin)
        {
            MarkerCollectionExtensions3.AddDotPin(this, pin);

            this.ClusterLayer.Source.UpdateCollection();
        }

        /// <summary>
        /// 表示オプションおよび表示オプション切り替え時の表示設定を指定して、ドットピンをレイヤに追加します。
        /// </summary>
        /// <param name="pin"></param>
        /// <param name="displayMode">ドットピンの表示範囲</param>
        /// <param name="displaySettings">ドットピンの表示設定</param>
        /// <param name="highlightDisplaySettings">マウスオーバー時の表示設定</param>
        public void Add(DotPin pin, DisplayModeOption displayMode, DotPinDisplaySettings displaySettings, DotPinDisplaySettings highlightDisplaySettings)
        {
            // The pin is configured first and then added. The single UpdateCollection at the end
            // therefore redraws it with the final mode and settings, not the defaults.
            pin.DisplayMode = displayMode;
            // Default holds the normal look and MouseOver holds the look used while the pointer is
            // over the pin.
            pin.SetDisplaySettings(DisplayModeOption.Default, displaySettings);
            pin.SetDisplaySettings(DisplayModeOption.MouseOver, highlightDisplaySettings);

            MarkerCollectionExtensions3.AddDotPin(this, pin);

            this.ClusterLayer.Source.UpdateCollection();
        }

        /// <summary>
        /// このレイヤに追加したドットピンの表示範囲を指定します。
        /// </summary>
        /// <param name="index">インデックス</param>
        /// <param name="displayMode">ドットピンの表示範囲</param>
        public void SetDisplayMode(int index, DisplayModeOption displayMode)
        {
            // The index follows List<T> rules, so a value below 0 or at least Count throws
            // ArgumentOutOfRangeException before anything is changed.
            this.Pins[index].DisplayMode = displayMode;

            // The refresh runs after the new value is stored so it picks that value up.
            // UpdateCollection follows so the cluster source sees the refreshed pin.
            MarkerCollectionExtensions3.RefreshDotPin(this, index);

            this.ClusterLayer.Source.UpdateCollection();
        }

        /// <summary>
        /// 指定されたインデックスのドットピンに説明を設定します。
        /// </summary>
        /// <param name="index"></param>
        /// <param name="description"></param>
        public void SetDescription(int index, string description)
        {
            this.Pins[index].Description = description;

            MarkerCollectionExtensions3.RefreshDotPin(this, index);

            this.ClusterLayer.Source.UpdateCollection();
        }

        /// <summary>
        /// オブジェクトのオプションを一括指定して変更します。
        /// </summary>
        /// <param name="index"></param>
        /// <param name="description"></param>
        /// <param name="displaySettings"></param>
        /// <param name="highlightDisplaySettings"></param>
        public void SetOptions(int index, string description, DotPinDisplaySettings displaySettings, DotPinDisplaySettings highlightDisplaySettings)
        {
            // All three values are stored before one refresh and one UpdateCollection, so the
            // layer is redrawn once rather than three times.
            this.Pins[index].Description = description;
            this.Pins[index].SetDisplaySettings(DisplayModeOption.Default, displaySettings);
            this.Pins[index].SetDisplaySettings(DisplayModeOption.MouseOver, highlightDisplaySettings);

            MarkerCollectionExtensions3.RefreshDotPin(this, index);

            this.ClusterLayer.Source.UpdateCollection();
        }

        public void SetLocation(int index, double lat, double lng)
        {
            MarkerCollectionExtensions3.SetDotPinPosition(this, index, lat, lng);

            this.ClusterLayer.Source.UpdateCollection();
        }


        /// <summary>
        /// このレイヤから指定されたインデックスのドットピンを削除します。
        /// </summary>
        /// <param name="index"></param>
        public void Remove(int index)
        {
            // Removing a pin shifts the indexes of every later pin down by one, so indexes held by
            // callers become stale.
            MarkerCollectionExtensions3.RemoveDotPin(this, index);

            this.ClusterLayer.Source.UpdateCollection();
        }

        /// <summary>
        /// このレイヤからドットピンを一括削除します。
        /// </summary>
        public void RemoveAll()
        {
            // After clearing, Count is 0, and the layer is still refreshed so the empty state is
            // drawn.
            MarkerCollectionExtensions3.ClearDotPins(this);

            this.ClusterLayer.Source.UpdateCollection();
        }

        /// <summary>
        /// 指定されたインデックスのドットピンにクリック可能属性を与えます
        /// </summary>
        /// <param name="index"></param>
        /// <param name="clickable"></param>
        public void SetClickable(int index, bool clickable)
        {
            MarkerCollectionExtensions3.SetDotPinClickable(this, index, clickable);

            this.ClusterLayer.Source.UpdateCollection();
        }

        /// <summary>
        /// 指定されたインデックスのドットピンにダブルクリック可能属性を与えます
        /// </summary>
        /// <param name="index"></param>
        /// <param name="doubleClickable"></param>
        public void SetDoubleClickable(int index, bool doubleClickable)
        {
            MarkerCollectionExtensions3.SetDotPinDoubleClickable(this, index, doubleClickable);

            this.ClusterLayer.Source.UpdateCollection();
        }

        /// <summary>
        /// Applies to every pin at once. This is used when the whole layer is shown or hidden.
        /// </summary>
        internal void SetVisible(bool isVisible)
        {
            MarkerCollectionExtensions3.SetAllDotPinsVisible(this, isVisible);

            this.ClusterLayer.Source.UpdateCollection();
        }

        public void SetZIndex(int index, int zIndex)
        {
            // A negative zIndex leaves the pin's order unchanged and only refreshes the layer. A
            // value of 0 or more is applied through SetDotPinZIndex, followed by UpdateCollection.
            if (zIndex < 0)
            {
                this.ClusterLayer.Source.UpdateCollection();
                return;
            }

            MarkerCollectionExtensions3.SetDotPinZIndex(this, index, zIndex);

            this.ClusterLayer.Source.UpdateCollection();
        }

        public void SetDraggable(int index, bool draggable)
        {
            MarkerCollectionExtensions3.SetDotPinDraggable(this, index, draggable);

            this.ClusterLayer.Source.UpdateCollection();
        }

        public void SetShowDescription(int index, bool showDescription)
        {
            MarkerCollectionExtensions3.SetDotPinShowDescription(this, index, showDescription);

            this.ClusterLayer.Source.UpdateCollection();
        }
        #endregion
    }
}
