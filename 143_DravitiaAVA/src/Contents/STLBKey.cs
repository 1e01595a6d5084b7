namespace Dravitia.AVA.Contents
{
    /// <summary>
    /// A key of the standard service book (STLB).
    /// </summary>
    public class STLBKey
    {
    }
}
