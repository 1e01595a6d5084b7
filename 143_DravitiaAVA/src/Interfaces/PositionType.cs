namespace Dravitia.AVA.Interfaces
{
    /// <summary>
    /// The kind of a position.
    /// </summary>
    public enum PositionType
    {
    }
}
