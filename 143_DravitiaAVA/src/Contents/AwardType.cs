namespace Dravitia.AVA.Contents
{
    /// <summary>
    /// How the contract is awarded.
    /// </summary>
    public enum AwardType
    {
    }
}
