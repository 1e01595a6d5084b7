namespace Dravitia.AVA.Contents
{
    /// <summary>
    /// A special kind of award.
    /// </summary>
    public enum SpecialAwardKind
    {
    }
}
