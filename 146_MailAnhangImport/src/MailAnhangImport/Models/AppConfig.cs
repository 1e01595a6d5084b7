namespace MailAnhangImport.Models;

/// <summary>
/// Settings from the command line (Name=Value).
/// </summary>
public class AppConfig
{
    public int FirmenNr { get; set; }
    public string OutlookFolderEntryID { get; set; } = "";
    public string ImportPath { get; set; } = "";
    /// <summary>Extensions without dot, comma separated, e.g. "pdf,xml".</summary>
    public string? AttachmentFileExtensions { get; set; }
    public string Benutzer { get; set; } = "";
    public bool CloseAppOnImport { get; set; }
    public string TempPath { get; set; } = "";
}
