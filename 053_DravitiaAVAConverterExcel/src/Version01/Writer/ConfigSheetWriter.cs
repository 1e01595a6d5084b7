/*
 * Writes a sheet named Config holding the settings and the encrypted project, for reading the
 * workbook back. Rows 1 to 6 put labels in column 1 and values in column 2. Rows 7 to 10 hold
 * notices, creation data and the tracking identifier. From row 11 down, column 1 holds the
 * serialized project one chunk per row, and the sheet is then set to very hidden.
 */
using ClosedXML.Excel;
using Dravitia.AVA.Abstracts;
using Dravitia.AVA.Contents.ServiceSpecificationContents;
using System;

namespace Dravitia.AVA.Converter.Excel.Version01.Writer
{
    public static class ConfigSheetWriter
    {
        /// <summary>
        /// Writes a config sheet into the given excel document
        /// </summary>
        /// <param name="excelDocument"></param>
        /// <param name="project"></param>
        /// <param name="servSpecIndex"></param>
        public static void WriteConfigSheet(IXLWorkbook excelDocument, Project project, int servSpecIndex, string worksheetnameOverview, string encryptionPassword, string trackingIdentifier, string brandingUrl)
        {
            // Add Worksheet
            var worksheet = excelDocument.AddWorksheet("Config");

            worksheet.SetCellValue(1, 1, "Configuration Version");
            worksheet.SetCellValue(2, 1, "Service Specification Index");
            worksheet.SetCellValue(4, 1, "Worksheetname Overview");
            worksheet.SetCellValue(5, 1, "Worksheetname ProjectInfo");
            worksheet.SetCellValue(6, 1, "Worksheetname Calculation");
            // Row 3 holds only the branding program name, with no value in column 2.
            worksheet.SetCellValue(3, 1, Converter.GetBrandingProgName(brandingUrl));

            // The configuration version is stored as the number 2.
            worksheet.SetCellValue(1, 2, 2);
            worksheet.SetCellValue(2, 2, servSpecIndex);
            worksheet.SetCellValue(4, 2, worksheetnameOverview);
            worksheet.SetCellValue(5, 2, Resource.ExcelWriter_ProjectInfo_SheetName);
            worksheet.SetCellValue(6, 2, Resource.ExcelExport_Calculation_SheetName);

            worksheet.SetCellValue(8, 1, "This worksheet contains configuration data needed so the file can be read again as GAEB file. Please do not modify any values.");
            worksheet.SetCellValue(7, 1, "Dieses Arbeitsblatt enthält Konfigurationsdaten, die dem späteren Einlesen als GAEB Datei dienen. Bitte ändern Sie keine Werte.");

            worksheet.SetCellValue(9, 1, "Created at " + DateTime.UtcNow.ToShortDateString() + " " + DateTime.UtcNow.ToShortTimeString() + " (UTC)");
            // Column 1 of row 9 gets readable UTC text, and column 2 gets the UTC time as a date
            // value.
            worksheet.SetCellValue(9, 2, DateTime.UtcNow);
            worksheet.SetCellValue(10, 1, trackingIdentifier);

            worksheet.Column(1).Width = 120;

            // Row 10 is the last fixed row, so the chunks fill column 1 from row 11 with no gaps.
            int row = 11;

            // The project is compressed, serialized and encrypted with the given password and
            // returned in pieces, each going into one cell.
            var splitted = JsonHandler.CompressSerializeAndEncryptProject(project, encryptionPassword);
            foreach (var element in splitted)
            {
                worksheet.SetCellValue(row++, 1, element);
            }

            // Hide worksheet
            worksheet.Visibility = XLWorksheetVisibility.VeryHidden;
        }
    }
}
