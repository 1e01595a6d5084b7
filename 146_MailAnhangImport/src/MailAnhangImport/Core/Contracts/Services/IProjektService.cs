namespace MailAnhangImport.Core.Contracts.Services;

public interface IProjektService
{
    /// <summary>The project numbers of the company (Projek_Vormaske).</summary>
    Task<List<string>> GetPrjNrnAsync();
}
