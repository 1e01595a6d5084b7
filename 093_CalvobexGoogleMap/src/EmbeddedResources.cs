internal static class EmbeddedResources
{
    /// <summary>
    /// Marker compared against parsed directive slots to mean that a value was not given.
    /// </summary>
    internal static readonly string Skip;
}
