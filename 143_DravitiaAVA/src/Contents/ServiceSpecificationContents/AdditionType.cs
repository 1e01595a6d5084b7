namespace Dravitia.AVA.Contents.ServiceSpecificationContents
{
    /// <summary>
    /// The kind of an addition to a text or position.
    /// </summary>
    public enum AdditionType
    {
        Unspecified,
        None = Unspecified,
        Owner,
        Bidder,
    }
}
