/*
 * Builds the whole workbook for one service specification of a project and returns it in a memory
 * stream. After the argument checks, the sheets are written in a fixed order: overview, project
 * info, calculation, then config. The overview's last used line sets the calculation sheet's
 * lookup and highlight ranges, so the overview comes first. All sheets refer to the overview by
 * the one name generated from the project.
 */
using ClosedXML.Excel;
using Dravitia.AVA.Contents.ServiceSpecificationContents;
using System;
using System.Linq;
using System.IO;

namespace Dravitia.AVA.Converter.Excel.Version01.Writer
{
    internal static class ExcelWriter
    {
        /// <summary>
        /// Writes the project to an excel document and returns it as a stream positioned at its start.
        /// </summary>
        /// <param name="project"></param>
        /// <param name="projectEncryptionPassword"></param>
        /// <param name="trackingIdentifier"></param>
        /// <param name="servSpecIndex"></param>
        /// <param name="writePrices"></param>
        /// <param name="writeLongText"></param>
        /// <param name="brandingUrl"></param>
        /// <returns></returns>
        internal static Stream GetStream(Project project, string projectEncryptionPassword, string trackingIdentifier, int servSpecIndex, bool writePrices, bool writeLongText, string brandingUrl)
        {
            if (project == null)
            {
                throw new ArgumentNullException(nameof(project));
            }

            // An empty list gets its own message before the index check runs.
            if (!project.ServiceSpecifications.Any())
            {
                throw new ArgumentException("No ServiceSpecifications present in the input project.");
            }

            // Valid indexes run from 0 to Count minus 1; e.g. with two specifications only 0 and 1
            // pass.
            if (servSpecIndex < 0 || servSpecIndex >= project.ServiceSpecifications.Count)
            {
                throw new ArgumentOutOfRangeException(nameof(servSpecIndex), string.Format(Resource.ExcelWriter_GetStream_ServSpecIndex_must_be_the_index_of_a_service_specification_in_the_project, nameof(servSpecIndex)));
            }

            // A null password becomes an empty string before it reaches the config sheet's
            // encryption.
            if (projectEncryptionPassword == null)
            {
                projectEncryptionPassword = string.Empty;
            }

            var stream = new MemoryStream();
            var excelDocument = new XLWorkbook();
            // Computed once, so the overview sheet, the formulas, the header text and the config
            // sheet all use the same name.
            var overviewWorksheetName = ExcelOverviewWorksheetNameGenerator.GetOverviewWorksheetName(project);

            // Document properties
            excelDocument.Properties.Category = Resource.ExcelExport_DocumentProperty_Category;
            excelDocument.Properties.Status = Resource.ExcelExport_DocumentProperty_ContentStatus;
            // Author and last-modified-by both get the branding program name.
            excelDocument.Properties.Author = Converter.GetBrandingProgName(brandingUrl);
            excelDocument.Properties.Comments = Resource.ExcelExport_DocumentProperty_Description;
            excelDocument.Properties.Keywords = Resource.ExcelExport_DocumentProperty_Keywords;
            excelDocument.Properties.LastModifiedBy = Converter.GetBrandingProgName(brandingUrl);
            excelDocument.Properties.Created = DateTime.UtcNow;
            excelDocument.Properties.Subject = string.Format(Resource.ExcelExport_DocumentProperty_Subject, project.ProjectInformation?.Name, overviewWorksheetName);
            // Title and subject use the same format string.
            excelDocument.Properties.Title = string.Format(Resource.ExcelExport_DocumentProperty_Subject, project.ProjectInformation?.Name, overviewWorksheetName);

            var overviewSheetWriter = new OverviewSheetWriter(excelDocument, project, project.ServiceSpecifications[servSpecIndex], writePrices, writeLongText);
            // The returned last overview row is passed to the calculation sheet writer.
            var lastLineUsedInOverview = overviewSheetWriter.WriteOverviewSheet(overviewWorksheetName, brandingUrl);

            // Writes the ProjectInfo sheet to the workbook
            ProjectInfoSheetWriter.WriteProjectInfoSheet(excelDocument, project, overviewWorksheetName, brandingUrl, servSpecIndex);

            // Writes the calculation sheet to the workbook
            var calcSheetWriter = new CalculationSheetWriter(excelDocument, project, servSpecIndex, overviewWorksheetName, lastLineUsedInOverview, writePrices, brandingUrl);
            // Comes after the overview because it needs lastLineUsedInOverview, and its price
            // component dropdown reads the project info sheet written just before.
            calcSheetWriter.WriteCalculationSheet();

            // Writes a configuration sheet (like a project id and so on, used to re-import the xlsx as xml)
            ConfigSheetWriter.WriteConfigSheet(excelDocument, project, servSpecIndex, overviewWorksheetName, projectEncryptionPassword, trackingIdentifier, brandingUrl);

            // Position to A1 and activate first worksheet
            excelDocument.Worksheet(overviewWorksheetName).Cell(1, 1).Select();
            // When printing, rows 1 to 3 of the overview repeat at the top of every page.
            excelDocument.Worksheet(overviewWorksheetName).PageSetup.SetRowsToRepeatAtTop(1, 3);

            excelDocument.SaveAs(stream);
            // Rewinds after saving, so the caller reads the file from its first byte and owns the
            // stream from then on.
            stream.Position = 0;

            return stream;
        }
    }
}
