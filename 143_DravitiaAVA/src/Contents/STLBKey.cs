namespace Dravitia.AVA.Contents
{
    public class STLBKey
    {
    }
}
