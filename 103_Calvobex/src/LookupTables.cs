internal static class LookupTables
{
    private const int ValueColumn = 0;

    private static readonly object[,] Table;

    private static int ToIndex(Coordinates r)
    {
        return ((byte)r);
    }
    #region lookup
    internal static string LookupString(Coordinates color)
    {
        string cvj = default;
        var array = Table;
        cvj = (string)array[ToIndex(color), ValueColumn];
        return cvj;
    }
    #endregion
    static LookupTables()
    {
        object[,] table = new object[4, 1];
        table[0, ValueColumn] = StringLookup.GetString("", 63174);
        table[1, ValueColumn] = StringLookup.GetString("", 61615);
        table[2, ValueColumn] = StringLookup.GetString("", 60396);
        table[3, ValueColumn] = StringLookup.GetString("", 60765);
        Table = table;
    }
}
