namespace Dravitia.AVA.Contents
{
    /// <summary>
    /// The warranty duration of a service specification.
    /// </summary>
    public class WarrantyDuration
    {
    }
}
