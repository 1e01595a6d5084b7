using System;
using Newtonsoft.Json;
using Calvobex.GoogleMap.DisplaySettings.Clusters;
using Calvobex.GoogleMap.DisplaySettings.Markers;
using Calvobex.GoogleMap.FeatureLayers;
using Calvobex.GoogleMap.Features.Collections.MarkerCollections;
using Calvobex.GoogleMap.Features.Markers;

/// <summary>
/// <para>Operations on <see cref="BallPin">ball-style</see> markers of a <see cref="ClusterableBallPinCollection" /></para>
/// <para>クラスタ表示が可能な<see cref="BallPin">バルーン型</see>マーカーの操作</para>
/// </summary>
internal static class MarkerCollectionExtensions2
{
    #region Methods

    #region Add
    /// <summary>
    /// <para>Add <see cref="BallPin" /> to the <see cref="ClusterableBallPinCollection" /> map layer</para>
    /// <para>該当する<see cref="BallPin">バルーン型</see>マーカーをクラスタレイヤに追加します</para>
    /// </summary>
    internal static void AddMarker(this ClusterableBallPinCollection collection, BallPin feature)
    {
        BallPinDisplaySettings drawableDisplaySettings = feature.GetDisplaySettings(feature.DisplayMode);
        if (drawableDisplaySettings == null)
        {
            drawableDisplaySettings =
                collection.Layer.GetDisplaySettings(feature.DisplayMode) as BallPinDisplaySettings;
        }

        var markerPath = MarkerImageCache.GetDrawableMarkerPath(drawableDisplaySettings, feature.Text);

        // symbol image by cluster size
        var sizeOptions = Enum.GetValues(typeof (ClusterSizeOption));
        var clusterImagePaths = new string[sizeOptions.Length];
        foreach (var value in sizeOptions)
        {
            var sizeOption = (ClusterSizeOption)value;
            var byCluster = new ClusterColorEntry
            {
                Color = collection.Layer.ClusterDisplaySettings.GetClusterColor(sizeOption), SizeOption = sizeOption,
            };
            clusterImagePaths[(int)sizeOption] = MarkerImageCache.GetSymbolImagePath(byCluster);
        }

        // set this feature layer
        ((FeatureLayer)collection.Layer).Source.ExecuteStringAsync(
            @"ggmap.setBallPin(""{0}"", {1}, {2}, {3}, {4}, {5}, {6}, {7}, {8}, {9}, {10}, {11}, {12}, {13}, {14}, {15}, {16}, {17});",
            new object[]
            {
                collection.Layer.Id,
                feature.Lat,
                feature.Lng,
                JsonConvert.SerializeObject(markerPath ?? string.Empty),
                JsonConvert.SerializeObject(feature.Description ?? string.Empty),
                JsonHelper.SerializeJson<string[]>(clusterImagePaths).Replace("'", "\""),
                JsonHelper.SerializeJson<int[]>(ClusterSizeLookup.SizeIndices),
                true,
                collection.Layer.ClusterInspectable,
                collection.Layer.ClusterClickable,
                collection.Layer.ShowDescription,
                collection.Layer.Inspectable,
                collection.Layer.Clickable,
                collection.Layer.DoubleClickable,
                collection.Layer.Visible,
                collection.Layer.ZIndex,
                collection.Layer.Draggable,
                collection.Layer.MaxClusteringZoom,
            });

        // add this feature data to the feature layer data
        collection.BallPins.Add(feature);
    }
    #endregion
    #region Set

    #region Inspectable
    /// <summary>
    /// <para>Set whether <see cref="BallPin" /> detailed display and setting form are enabled or not</para>
    /// <para>該当する<see cref="BallPin">バルーン型</see>マーカーの詳細・設定表示を有効にするか否かを指定します</para>
    /// </summary>
    /// <param name="index"><para>Index of <see cref="BallPin" /> to use</para><para>対象となる<see cref="BallPin">バルーン型</see>マーカーのインデックス</para></param>
    /// <param name="inspectable"><para>Whether to enable it or not</para><para>詳細・設定表示を有効にするか否か</para></param>
    internal static void SetMarkerInspectable(this ClusterableBallPinCollection collection, int index, bool inspectable)
    {
        collection.BallPins[index].Inspectable = inspectable;
        // set this feature layer
        ((FeatureLayer)collection.Layer).Source.ExecuteStringAsync(
            @"ggmap.setBallPinInspectable(""{0}"", {1}, {2});",
            new object[] { collection.Layer.Id, index, inspectable });
    }
    #endregion
    #region Clickable
    /// <summary>
    /// <para>Set whether <see cref="BallPin" /> pops-up is enabled or not</para>
    /// <para>該当する<see cref="BallPin">バルーン型</see>マーカーのポップアップを有効にするか否かを指定します</para>
    /// </summary>
    /// <param name="index"><para>Index of <see cref="BallPin" /> to use</para><para>対象となる<see cref="BallPin">バルーン型</see>マーカーのインデックス</para></param>
    /// <param name="clickable"><para>Whether to enable it or not</para><para>ポップアップを有効にするか否か</para></param>
    internal static void SetMarkerClickable(this ClusterableBallPinCollection collection, int index, bool clickable)
    {
        collection.BallPins[index].Clickable = clickable;
        // set this feature layer
        ((FeatureLayer)collection.Layer).Source.ExecuteStringAsync(
            @"ggmap.setBallPinClickable(""{0}"", {1}, {2});",
            new object[] { collection.Layer.Id, index, clickable });
    }
    #endregion
    #region Visible
    /// <summary>
    /// <para>Set whether all <see cref="BallPin" /> display is valid or not</para>
    /// <para>すべての<see cref="BallPin">バルーン型</see>マーカーの表示を有効にするか否かを指定します</para>
    /// </summary>
    /// <param name="visible"><para>Whether to enable it or not</para><para>表示を有効にするか否か</para></param>
    internal static void SetAllMarkersVisible(this ClusterableBallPinCollection collection, bool visible)
    {
        // set this feature layer
        ((FeatureLayer)collection.Layer).Source.ExecuteStringAsync(
            @"ggmap.setBallPinsVisible(""{0}"", {1});",
            new object[] { collection.Layer.Id, visible });
        for (var i = 0; i < collection.BallPins.Count; i++)
        {
            collection.BallPins[i].Visible = visible;
        }
    }

    /// <summary>
    /// <para>Set whether <see cref="BallPin" /> display is valid or not</para>
    /// <para>該当する<see cref="BallPin">バルーン型</see>マーカーの表示を有効にするか否かを指定します</para>
    /// </summary>
    /// <param name="index"><para>Index of <see cref="BallPin" /> to use</para><para>対象となる<see cref="BallPin">バルーン型</see>マーカーのインデックス</para></param>
    /// <param name="visible"><para>Whether to enable it or not</para><para>表示を有効にするか否か</para></param>
    internal static void SetMarkerVisible(this ClusterableBallPinCollection collection, int index, bool visible)
    {
        collection.BallPins[index].Visible = visible;
        // set this feature
        ((FeatureLayer)collection.Layer).Source.ExecuteStringAsync(
            @"ggmap.setBallPinVisible(""{0}"", {1}, {2});",
            new object[] { collection.Layer.Id, index, visible });
    }
    #endregion
    #region ZIndex
    /// <summary>
    /// <para>Set stack order of all <see cref="BallPin" /> on the map</para>
    /// <para>すべての<see cref="BallPin">バルーン型</see>マーカーの、地図上における重なり順を指定します</para>
    /// </summary>
    /// <param name="zIndex"><para>Stack order</para><para>重なり順</para></param>
    internal static void SetAllMarkersZIndex(this ClusterableBallPinCollection collection, int zIndex)
    {
        // set this feature layer
        ((FeatureLayer)collection.Layer).Source.ExecuteStringAsync(
            @"ggmap.setBallPinsZIndex(""{0}"", {1});",
            new object[] { collection.Layer.Id, zIndex });
        for (var i = 0; i < collection.BallPins.Count; i++)
        {
            collection.BallPins[i].ZIndex = zIndex;
        }
    }
    #endregion
    #region Draggable
    /// <summary>
    /// <para>Set whether <see cref="BallPin" /> is draggable move or not</para>
    /// <para>該当する<see cref="BallPin">バルーン型</see>マーカーを地図上でドラッグして移動できるか否かを指定します</para>
    /// </summary>
    /// <param name="index"><para>Index of <see cref="BallPin" /> to use</para><para>対象となる<see cref="BallPin">バルーン型</see>マーカーのインデックス</para></param>
    /// <param name="draggable"><para>Whether it is draggable move or not</para><para>地図上でドラッグして移動できるか否か</para></param>
    internal static void SetMarkerDraggable(this ClusterableBallPinCollection collection, int index, bool draggable)
    {
        collection.BallPins[index].Draggable = draggable;
        // set this feature layer
        ((FeatureLayer)collection.Layer).Source.ExecuteStringAsync(
            @"ggmap.setBallPinDraggable(""{0}"", {1}, {2});",
            new object[] { collection.Layer.Id, index, draggable });
    }
    #endregion

    #endregion
    #region Delete
    /// <summary>
    /// <para>Delete <see cref="BallPin" /> from the <see cref="ClusterableBallPinCollection" /> map layer</para>
    /// <para>該当する<see cref="BallPin">バルーン型</see>マーカーをクラスタレイヤから削除します</para>
    /// </summary>
    /// <param name="index"><para>Index of <see cref="BallPin" /> to delete</para><para>削除対象となる<see cref="BallPin">バルーン型</see>マーカーのインデックス</para></param>
    internal static void RemoveMarker(this ClusterableBallPinCollection collection, int index)
    {
        collection.BallPins.RemoveAt(index);
        // set this feature layer
        ((FeatureLayer)collection.Layer).Source.ExecuteStringAsync(
            @"ggmap.deleteBallPin(""{0}"", {1});",
            new object[] { collection.Layer.Id, index });
    }
    /// <summary>
    /// <para>Delete all <see cref="BallPin" /> from the <see cref="ClusterableBallPinCollection" /> map layer</para>
    /// <para>該当する<see cref="BallPin">バルーン型</see>マーカー すべてをクラスタレイヤから削除します</para>
    /// </summary>
    internal static void ClearMarkers(this ClusterableBallPinCollection collection)
    {
        collection.BallPins.Clear();
        // set this feature layer
        ((FeatureLayer)collection.Layer).Source.ExecuteStringAsync(
            @"ggmap.deleteBallPins(""{0}"");",
            new object[] { collection.Layer.Id });
    }
    #endregion

    #endregion
}
