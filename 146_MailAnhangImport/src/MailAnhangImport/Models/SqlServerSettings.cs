namespace MailAnhangImport.Models;

/// <summary>
/// Section [Version] of calsavex.ini.
/// </summary>
public class SqlServerSettings
{
    public string SqlServer { get; set; } = "";
    public string SqlUser { get; set; } = "";
    public string SqlPasswort { get; set; } = "";
}
