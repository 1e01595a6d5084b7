namespace Dravitia.AVA.Contents.ServiceSpecificationContents
{
    /// <summary>
    /// A sub description of a position.
    /// </summary>
    public class SubDescription
    {
    }
}
