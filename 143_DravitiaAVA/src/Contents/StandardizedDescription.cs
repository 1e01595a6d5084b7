namespace Dravitia.AVA.Contents
{
    public class StandardizedDescription
    {
    }
}
