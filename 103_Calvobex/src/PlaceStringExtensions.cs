using System.Collections.Generic;

internal static class PlaceStringExtensions
{
    internal static string JoinParts(this SerializableRecord a)
    {
        return a == null ? string.Empty : a.Label + ":" + a.Description;
    }
    #region Table
    internal static void ReplaceAll(this List<SerializableRecord> a, List<SerializableRecord> b)
    {
        if (a == null) return;
        if (b == null)
        {
            return;
        }

        a.Clear();
        foreach (var item in b)
        {
            SerializableRecord d = new SerializableRecord();
            d.CopyFrom(item);
            a.Add(d);
        }
    }
    #endregion

}
