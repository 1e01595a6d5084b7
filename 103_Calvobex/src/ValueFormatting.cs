/// <summary>
/// Extension methods that turn int and byte values into text through ToString.
/// </summary>
internal static class ValueFormatting
{
    internal static string ToText(this int x)
    {
        return x.ToString("");
    }

    internal static string ToText(this byte x)
    {
        return x.ToString("");
    }
}
