namespace Dravitia.AVA.Contents.ServiceSpecificationContents
{
    /// <summary>
    /// The GAEB exchange phase of a service specification.
    /// </summary>
    public enum ExchangePhase
    {
    }
}
