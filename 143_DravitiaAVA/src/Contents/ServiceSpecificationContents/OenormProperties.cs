namespace Dravitia.AVA.Contents.ServiceSpecificationContents
{
    /// <summary>
    /// ÖNORM properties of a group.
    /// </summary>
    public class OenormProperties
    {
    }
}
