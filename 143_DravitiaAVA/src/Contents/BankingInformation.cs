namespace Dravitia.AVA.Contents
{
    public class BankingInformation
    {
    }
}
