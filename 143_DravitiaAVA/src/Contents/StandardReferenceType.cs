namespace Dravitia.AVA.Contents
{
    /// <summary>
    /// The kind of a standard reference.
    /// </summary>
    public enum StandardReferenceType
    {
    }
}
