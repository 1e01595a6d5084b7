namespace Dravitia.AVA.Contents.ServiceSpecificationContents
{
    /// <summary>
    /// The ÖNORM origin code of an element.
    /// </summary>
    public enum OenormOriginCode
    {
    }
}
