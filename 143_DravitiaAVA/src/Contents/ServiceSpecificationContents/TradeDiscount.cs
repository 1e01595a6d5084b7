namespace Dravitia.AVA.Contents.ServiceSpecificationContents
{
    /// <summary>
    /// A trade discount of a service specification.
    /// </summary>
    public class TradeDiscount
    {
    }
}
