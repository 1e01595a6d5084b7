namespace Dravitia.AVA.Contents
{
    /// <summary>
    /// Bank details of a party.
    /// </summary>
    public class BankingInformation
    {
    }
}
