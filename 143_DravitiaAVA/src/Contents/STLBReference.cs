namespace Dravitia.AVA.Contents
{
    /// <summary>
    /// A reference into the standard service book (STLB).
    /// </summary>
    public class STLBReference
    {
    }
}
