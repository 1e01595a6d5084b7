namespace Dravitia.AVA.Contents.ServiceSpecificationContents
{
    /// <summary>
    /// Trade (commerce) properties of a position.
    /// </summary>
    public class CommerceProperties
    {
    }
}
