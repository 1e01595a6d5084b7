namespace Dravitia.AVA.Contents.ServiceSpecificationContents
{
    /// <summary>
    /// The kind of service of a position.
    /// </summary>
    public enum ServiceType
    {
    }
}
