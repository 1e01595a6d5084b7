namespace MailAnhangImport.Core.Models;

/// <summary>
/// An Outlook mail as the import uses it; AttachmentFileNames in Outlook's order (index 1 first).
/// </summary>
public class Mail
{
    public string EntryID { get; set; } = "";
    public string? Subject { get; set; }
    public string? Body { get; set; }
    public string? Sender { get; set; }
    public string? Recipients { get; set; }
    public DateTime ReceivedTime { get; set; }
    public List<string> AttachmentFileNames { get; set; } = [];
}
