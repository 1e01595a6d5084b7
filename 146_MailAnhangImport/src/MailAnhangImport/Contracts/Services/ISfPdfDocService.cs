/*
 * Loads a PDF from a path, and writes a mail as a PDF.
 */
using MailAnhangImport.Core.Models;
using Syncfusion.Pdf;

namespace MailAnhangImport.Contracts.Services;

public interface ISfPdfDocService
{
    PdfDocumentBase LoadPdfDoc(string filePath);

    void CreatePdfFromMail(string filePath, Mail mail);
}
