namespace Dravitia.AVA.Contents.ServiceSpecificationContents
{
    /// <summary>
    /// The quantity with which a position complements another.
    /// </summary>
    public class ComplementedByQuantity
    {
    }
}
