namespace Dravitia.AVA.Contents
{
    /// <summary>
    /// The unit of a duration.
    /// </summary>
    public enum DurationUnit
    {
    }
}
