namespace Dravitia.AVA.Contents.ServiceSpecificationContents
{
    /// <summary>
    /// The commission state of a position.
    /// </summary>
    public enum ComissionStatus
    {
    }
}
