namespace Dravitia.AVA.Contents.ServiceSpecificationContents
{
    /// <summary>
    /// The kind of file a service specification was read from.
    /// </summary>
    public enum Origin
    {
        Unknown,
        Reb
    }
}
