namespace Dravitia.AVA.Contents
{
    public class STLBReference
    {
    }
}
