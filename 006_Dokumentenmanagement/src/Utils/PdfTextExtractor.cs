using System.Linq;
using System.Text;
using Xfinium.Pdf;
using Xfinium.Pdf.Content;

namespace Dokumentenmanagement.Utils
{
	class PdfTextExtractor
	{
		public static string ExtractTextFromPdfFile(string pstrPdfFilePath)
		{
			// Load PDF document
			PdfFixedDocument document = new PdfFixedDocument(pstrPdfFilePath);
			StringBuilder sb = new StringBuilder();

			// Iterate all pages
			for (int i = 0; i <= document.Pages.Count - 1; i++)
			{
				// Create content extractor for a page
				PdfContentExtractor extractor = new PdfContentExtractor(document.Pages[i]);
				// Extract text from page content and add line break at the end   
				sb.AppendLine(extractor.ExtractText());
			}

			return sb.ToString();
		}
	}
}
