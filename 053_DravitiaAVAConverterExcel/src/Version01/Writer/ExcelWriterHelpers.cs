/*
 * Sets up A4 pages in landscape or portrait and caps text at Excel's cell length limit. Both page
 * setups put the given header text in the center of the header and the date on its right. Both put
 * the branding program name at the left of the footer. Both number pages as current page, slash,
 * total pages, e.g. 3/12.
 */
using ClosedXML.Excel;
using System;

namespace Dravitia.AVA.Converter.Excel.Version01.Writer
{
    public static class ExcelWriterHelpers
    {
        public static void WriteHeaderAndFooterTextToCurrentWorksheet_Landscape(this IXLWorksheet worksheet, string headerText, string brandingUrl)
        {
            // Landscape alone sets left and right margins to 0.40 and the bottom margin to 1, and
            // prints page numbers in the right footer.
            worksheet.PageSetup.PageOrientation = XLPageOrientation.Landscape;
            worksheet.PageSetup.PaperSize = XLPaperSize.A4Paper;
            worksheet.PageSetup.Margins.Left = 0.40;
            worksheet.PageSetup.Margins.Right = 0.40;
            worksheet.PageSetup.Margins.Bottom = 1;
            worksheet.PageSetup.Header.Center.AddText(headerText, XLHFOccurrence.AllPages);

            worksheet.PageSetup.Header.Right.AddText(XLHFPredefinedText.Date, XLHFOccurrence.AllPages);

            worksheet.PageSetup.Footer.Left.AddText(Converter.GetBrandingProgName(brandingUrl), XLHFOccurrence.AllPages);
            worksheet.PageSetup.Footer.Right.AddText(XLHFPredefinedText.PageNumber, XLHFOccurrence.AllPages);
            worksheet.PageSetup.Footer.Right.AddText(@"/", XLHFOccurrence.AllPages);
            worksheet.PageSetup.Footer.Right.AddText(XLHFPredefinedText.NumberOfPages, XLHFOccurrence.AllPages);
        }

        /// <summary>
        /// Portrait leaves the margins at their defaults and prints page numbers at the left of the
        /// header instead of the footer.
        /// </summary>
        public static void WriteHeaderAndFooterTextToCurrentWorksheet_Portrait(this IXLWorksheet worksheet, string headerText, string brandingUrl)
        {
            worksheet.PageSetup.PageOrientation = XLPageOrientation.Portrait;
            worksheet.PageSetup.PaperSize = XLPaperSize.A4Paper;
            worksheet.PageSetup.Header.Center.AddText(headerText, XLHFOccurrence.AllPages);

            worksheet.PageSetup.Header.Right.AddText(XLHFPredefinedText.Date, XLHFOccurrence.AllPages);

            worksheet.PageSetup.Header.Left.AddText(XLHFPredefinedText.PageNumber, XLHFOccurrence.AllPages);
            worksheet.PageSetup.Header.Left.AddText(@"/", XLHFOccurrence.AllPages);
            worksheet.PageSetup.Header.Left.AddText(XLHFPredefinedText.NumberOfPages, XLHFOccurrence.AllPages);

            worksheet.PageSetup.Footer.Left.AddText(Converter.GetBrandingProgName(brandingUrl), XLHFOccurrence.AllPages);
        }

        /// <summary>
        /// Returns a string with a maximum length of 32k, which is the maximum cell content length in excel
        /// </summary>
        /// <param name="value">The input string</param>
        /// <returns></returns>
        public static string TruncateStringToExcelMaxLengthIfRequired(string value)
        {
            // Null passes through unchanged; e.g. a 40,000-character text keeps its first 32,000
            // characters, which stays under Excel's 32,767 per cell.
            if (value?.Length > 32_000)
            {
                return value.Substring(0, 32_000);
            }

            return value;
        }
    }
}
