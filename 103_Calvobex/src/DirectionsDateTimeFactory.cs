using System;
using Calvobex.GoogleMap.Directions.Results;

/// <summary> Directions date time factory </summary>
internal class DirectionsDateTimeFactory
{
    #region . ParseDateTime .
    /// <summary> Parse </summary>
    internal static DirectionsDateTime ParseDateTime(int itemVersion, string item)
    {
        if (item.Equals(string.Empty)) return default;

        var itemList = SegmentHelper.SplitBySegment(itemVersion, item);
        if (itemList.Length != ITEM_OPTION_COUNT) return default;

        var result = new DirectionsDateTime()
        {
            Text = SegmentHelper.NullIfPlaceholder(itemList[(int)ItemOption.Text]),
            TimeZone = SegmentHelper.NullIfPlaceholder(itemList[(int)ItemOption.TimeZone]),
            Value = DateTimeFormatter.ParseDate(itemVersion + 1, itemList[(int)ItemOption.Value]),
        };

        return result;
    }
    #endregion

    #region . ItemOption .
    /// <summary> Item option </summary>
    private enum ItemOption
    {
        /// <summary> Text </summary>
        Text = 0,

        /// <summary> Time zone </summary>
        TimeZone = 1,

        /// <summary> Value </summary>
        Value = 2,
    }
    #endregion

    #region . ITEM_OPTION_COUNT .
    /// <summary> Item count </summary>
    private static readonly int ITEM_OPTION_COUNT = Enum.GetValues(typeof(ItemOption)).Length;
    #endregion
}
