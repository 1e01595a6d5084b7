namespace Dravitia.AVA.Contents
{
    /// <summary>
    /// The addendum state of a service specification.
    /// </summary>
    public enum AddendumStatus
    {
    }
}
