/*
 * Keeps an ordered list of icon pins belonging to one icon pin layer and offers index-based
 * operations to add, restyle, hide and remove them. Each public mutator either changes a stored
 * pin directly and then asks IconPinExtensions to refresh that pin's display, or hands the whole
 * collection plus an index to an IconPinExtensions helper. Every mutator then calls NotifyChanged
 * on the layer's Source, so the layer hears of each edit only after it has been applied. Indexes
 * refer to positions in Pins.
 */
using Calvobex.GoogleMap.DisplaySettings;
using Calvobex.GoogleMap.DisplaySettings.Markers;
using Calvobex.GoogleMap.FeatureLayers.MarkerLayers;
using System.Collections.Generic;

namespace Calvobex.GoogleMap.Features.Collections.MarkerCollections
{
    /// <summary>
    /// ピンのコレクションを表します。
    /// </summary>
    public sealed class IconPinCollection : FeatureCollectionBase
    {
        /// <summary>
        /// Owning layer; its Source receives a NotifyChanged call after every public edit.
        /// </summary>
        internal IconPinLayer Layer { get; private set; }

        /// <summary>
        /// Storage addressed by the index parameters. SetDisplaySettings, SetIcon and
        /// SetDescription index it directly, so an out-of-range index throws
        /// ArgumentOutOfRangeException before any refresh or notification happens.
        /// </summary>
        internal List<Markers.IconPin> Pins { get; private set; }

        /// <summary>
        /// Only code in this assembly creates a collection, binding it to one layer; the list
        /// starts empty, so Count begins at 0.
        /// </summary>
        internal IconPinCollection(IconPinLayer layer)
        {
            this.Layer = layer;
            this.Pins = new List<Markers.IconPin>();
        }

        /// <summary>
        /// Iconピンの数を取得します。
        /// </summary>
        public int Count => Pins.Count;

        /// <summary>
        /// Iconピンを追加します。
        /// </summary>
        /// <param name="iconPin">追加対象のアイコンピン。</param>
        public void Add(Markers.IconPin iconPin)
        {
            // The helper receives the collection itself rather than the list, so any work beyond
            // storing the pin stays inside IconPinExtensions; notification follows afterwards.
            IconPinExtensions.AddPin(this, iconPin);
            this.Layer.Source.NotifyChanged();
        }

        /// <summary>
        /// Iconピンを追加します。
        /// </summary>
        /// <param name="iconPin">追加対象のアイコンピン。</param>
        /// <param name="displayMode">表示モード。</param>
        /// <param name="displaySettings">通常時表示設定。</param>
        /// <param name="highlightDisplaySettings">強調時表示設定。</param>
        public void Add(Markers.IconPin iconPin,
            DisplayModeOption displayMode,
            IconPinDisplaySettings displaySettings,
            IconPinDisplaySettings highlightDisplaySettings)
        {
            // Mode and both settings are written onto the pin before the single-argument Add runs,
            // so the pin already carries them when it is added and the layer is notified only
            // once.
            iconPin.DisplayMode = displayMode;
            iconPin.SetDisplaySettings(DisplayModeOption.Basic, displaySettings);
            iconPin.SetDisplaySettings(DisplayModeOption.Highlight, highlightDisplaySettings);

            this.Add(iconPin);
        }

        /// <summary>
        /// 表示設定を行います。
        /// </summary>
        /// <param name="index">インデックス。</param>
        /// <param name="displayMode">表示モード。</param>
        /// <param name="displaySettings">通常時表示設定。</param>
        public void SetDisplaySettings(int index,
            DisplayModeOption displayMode,
            IconPinDisplaySettings displaySettings)
        {
            this.Pins[index].SetDisplaySettings(displayMode, displaySettings);

            // The settings were changed on the stored pin in place; this refresh lets the
            // displayed pin pick up the new settings before the layer is notified.
            IconPinExtensions.RefreshPinDisplay(this, index);
            this.Layer.Source.NotifyChanged();
        }

        /// <summary>
        /// アイコンを変更します。
        /// </summary>
        /// <param name="index">インデックス。</param>
        /// <param name="icon">アイコン。</param>
        public void SetIcon(int index, Markers.IconPinOption icon)
        {
            // Same pattern as SetDisplaySettings: change the stored pin, refresh its display at
            // that index, then notify.
            this.Pins[index].Icon = icon;

            IconPinExtensions.RefreshPinDisplay(this, index);
            this.Layer.Source.NotifyChanged();
        }

        /// <summary>
        /// 説明を変更します。
        /// </summary>
        /// <param name="index">インデックス。</param>
        /// <param name="description">説明。</param>
        public void SetDescription(int index, string description)
        {
            this.Pins[index].Description = description;
            IconPinExtensions.RefreshPinDisplay(this, index);
            this.Layer.Source.NotifyChanged();
        }
        /// <summary>
        /// Iconピンを削除します。
        /// </summary>
        /// <param name="index">インデックス。</param>
        public void Remove(int index)
        {
            IconPinExtensions.RemovePin(this, index);
            this.Layer.Source.NotifyChanged();
        }

        /// <summary>
        /// すべてのIconピンを削除します。
        /// </summary>
        public void RemoveAll()
        {
            IconPinExtensions.ClearPins(this);
            this.Layer.Source.NotifyChanged();
        }

        /// <summary>
        /// インスペクタブルを設定します。（情報ウィンドウの有無を決めます）
        /// </summary>
        /// <param name="index">インデックス。</param>
        /// <param name="inspectable">インスペクタブルの値。</param>
        public void SetInspectable(int index, bool inspectable)
        {
            IconPinExtensions.SetPinInspectable(this, index, inspectable);
            this.Layer.Source.NotifyChanged();
        }

        /// <summary>
        /// ダブルクリック
        /// </summary>
        /// <param name="index">インデックス。</param>
        /// <param name="doubleClickable">ダブルクリック可能にする 真偽</param>
        public void SetDoubleClickable(int index, bool doubleClickable)
        {
            IconPinExtensions.SetPinDoubleClickable(this, index, doubleClickable);
            this.Layer.Source.NotifyChanged();
        }

        /// <summary>
        /// 表示（可視状態）を切り替えます。
        /// </summary>
        /// <param name="index">インデックス。</param>
        /// <param name="visible">表示するかどうか。</param>
        public void SetVisible(int index, bool visible)
        {
            IconPinExtensions.SetPinVisible(this, index, visible);
            this.Layer.Source.NotifyChanged();
        }

        /// <summary>
        /// ZIndex設定
        /// </summary>
        /// <param name="index">インデックス。</param>
        /// <param name="zIndex">ZIndex。</param>
        public void SetZIndex(int index, int zIndex)
        {
            // Negative values are ignored rather than rejected: SetZIndex(2, -1) leaves pin 2's
            // z-index unchanged but still calls NotifyChanged, while SetZIndex(2, 0) applies 0.
            if (zIndex >= 0)
            {
                IconPinExtensions.SetPinZIndex(this, index, zIndex);
            }
            this.Layer.Source.NotifyChanged();
        }

        /// <summary>
        /// DragDrop可能
        /// </summary>
        /// <param name="index">インデックス。</param>
        /// <param name="draggable">DragDrop可能にする真偽</param>
        public void SetDraggable(int index, bool draggable)
        {
            IconPinExtensions.SetPinDraggable(this, index, draggable);
            this.Layer.Source.NotifyChanged();
        }

    }
}
