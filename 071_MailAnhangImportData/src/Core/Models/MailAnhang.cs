namespace MailAnhangImport.Core.Models;

/// <summary>
/// One attachment of an Outlook mail and its import state (row of Velvelor_ImportMailAnhang); a mail's attachment is
/// identified by MailEntryIDNeu and AttachmentIndex (1-based, as in Outlook).
/// </summary>
public class MailAnhang
{
    public int RecordNr { get; set; }
    public string MailEntryIDNeu { get; set; } = "";
    public int AttachmentIndex { get; set; }
    public string? AttachmentFileName { get; set; }
    public string? Subject { get; set; }
    public string? Sender { get; set; }
    public string? Recipients { get; set; }
    public DateTime? ReceivedTime { get; set; }
    public string? FolderEntryIDNeu { get; set; }
    public string? FolderPath { get; set; }
    public string? ImportPfad { get; set; }
    /// <summary>"Abgerufen", "Importiert" or "Verworfen".</summary>
    public string? Status { get; set; }
    public DateTime? GespeichertAm { get; set; }
    public string? GespeichertVon { get; set; }
}
