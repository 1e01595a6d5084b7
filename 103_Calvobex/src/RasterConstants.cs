/// <summary>
/// SourceCopy is passed to BitBlt as dwRop and copies source pixels unchanged.
/// </summary>
internal class RasterConstants
{
    // Fields
    internal const int SourceCopy = 0xcc0020;
}
