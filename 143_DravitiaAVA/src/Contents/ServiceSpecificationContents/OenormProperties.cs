namespace Dravitia.AVA.Contents.ServiceSpecificationContents
{
    public class OenormProperties
    {
    }
}
