namespace Dravitia.AVA.Contents
{
    public class WarrantyDuration
    {
    }
}
