using System.IO;
using System.Net;
using MailAnhangImport.Contracts.Services;
using MailAnhangImport.Core.Models;
using Syncfusion.HtmlConverter;
using Syncfusion.Pdf;
using Syncfusion.Pdf.Parsing;

namespace MailAnhangImport.Services;

public class SfPdfDocService : ISfPdfDocService
{
    public PdfDocumentBase LoadPdfDoc(string filePath) => new PdfLoadedDocument(filePath);

    /// <summary>
    /// The mail's subject and text as HTML beside the PDF, converted by Syncfusion's HTML converter.
    /// </summary>
    public void CreatePdfFromMail(string filePath, Mail mail)
    {
        var htmlFilePath = Path.ChangeExtension(filePath, ".html");
        File.WriteAllText(htmlFilePath, $"<html><body><h3>{WebUtility.HtmlEncode(mail.Subject)}</h3><pre>{WebUtility.HtmlEncode(mail.Body)}</pre></body></html>");
        using var pdf = new HtmlToPdfConverter().Convert(htmlFilePath);
        pdf.Save(filePath);
    }
}
