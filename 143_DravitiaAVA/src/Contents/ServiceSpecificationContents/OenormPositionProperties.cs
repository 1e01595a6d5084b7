namespace Dravitia.AVA.Contents.ServiceSpecificationContents
{
    /// <summary>
    /// ÖNORM properties of a position.
    /// </summary>
    public class OenormPositionProperties
    {
    }
}
