/*
 * Builds the project information sheet. The project name goes in row 1, column 2, which the
 * overview sheet's formula reads, and a price-components header goes in row 2. From row 3 come the
 * labour-time label and the non-blank price components, then a buyer block and a bidder block.
 * Each block holds name lines followed by seven address and contact rows. A running row counter,
 * passed by ref to the shared party writer, keeps every block directly after the previous one. The
 * buyer comes from the project information, while the bidder comes from the service specification
 * at servSpecIndex.
 */
using ClosedXML.Excel;
using Dravitia.AVA.Contents;
using System.Linq;

namespace Dravitia.AVA.Converter.Excel.Version01.Writer
{
    public static class ProjectInfoSheetWriter
    {
        public static void WriteProjectInfoSheet(IXLWorkbook excelDocument, Project project, string shortProjectName, string brandingUrl, int servSpecIndex)
        {
            var projectInfoWorksheet = excelDocument.AddWorksheet(Resource.ExcelWriter_ProjectInfo_SheetName);
            projectInfoWorksheet.WriteHeaderAndFooterTextToCurrentWorksheet_Portrait(string.Format(Resource.ExcelExport_ProjectInfoSheet_HeaderText, shortProjectName), brandingUrl);

            // Styles
            projectInfoWorksheet.Column(1).Width = 30d;
            projectInfoWorksheet.Column(2).Width = 40d;
            projectInfoWorksheet.SetCellBoldStyle(1, 1); // Project name
            projectInfoWorksheet.SetCellBoldWithBottomThinBorder(2, 1); // Price components label
            projectInfoWorksheet.SetCellBoldWithBottomThinBorder(2, 2); // Price components value
            projectInfoWorksheet.Range(2, 1, 2, 2).Merge(); // Price components label & value range merge

            projectInfoWorksheet.SetCellValue(1, 1, Resource.ExcelExport_ProjectInfo_LabelProjectName);

            // A blank project name is replaced by the default sheet name, so the overview formula
            // never gets an empty cell here.
            var projectName = string.IsNullOrWhiteSpace(project.ProjectInformation.Name) ? Resource.ExcelExport_DefaultWorksheetName : project.ProjectInformation.Name;
            projectInfoWorksheet.SetCellValue(1, 2, projectName);

            projectInfoWorksheet.SetCellValue(2, 1, Resource.ExcelExport_ProjectInfo_LabelPriceComponents);

            // Row 3 is the first free row under the price-components header; every later block is
            // placed relative to this counter.
            var currentLine = 3;

            if (!string.IsNullOrWhiteSpace(project.ProjectInformation.LabourTimeLabel))
            {
                projectInfoWorksheet.SetCellValue(currentLine, 1, Resource.ExcelExport_ProjectInfo_LabelLabourTimeComponent);
                projectInfoWorksheet.SetCellValue(currentLine++, 2, project.ProjectInformation.LabourTimeLabel);
            }

            // Numbering counts only non-blank components, so ["A", "", "B"] gives labels 1 and 2.
            var priceComponentIndex = 1;
            foreach (var priceComponent in project.ProjectInformation.PriceComponents.Where(curr => !string.IsNullOrWhiteSpace(curr))) // Price components are a text array
            {
                projectInfoWorksheet.SetCellValue(currentLine, 1, string.Format(Resource.ExcelExport_ProjectInfo_PriceComponentsLabel, priceComponentIndex++)); // Price component label
                projectInfoWorksheet.SetCellValue(currentLine++, 2, priceComponent); // Price component name/definition
            }

            // Leaves one empty row before the buyer header.
            currentLine++;

            projectInfoWorksheet.Range(currentLine, 1, currentLine, 2).Merge(); // Buyer information label range merge
            projectInfoWorksheet.SetCellBoldWithBottomThinBorder(currentLine, 1);
            projectInfoWorksheet.SetCellBoldWithBottomThinBorder(currentLine, 2);
            projectInfoWorksheet.SetCellValue(currentLine++, 1, Resource.ExcelExport_ProjectInfo_HeaderBuyer);

            // Write buyer data
            projectInfoWorksheet.SetCellValue(currentLine, 1, Resource.ExcelExport_ProjectInfo_PartyInfo_Name); // Label
            if (!string.IsNullOrWhiteSpace(project.ProjectInformation?.Buyer?.Name))
            {
                // Splits on CRLF, a lone CR or a lone LF, then drops blank lines and trims the
                // rest. For example, "Firm\r\n Dept \n\n" gives ["Firm", "Dept"]: the first line
                // sits beside the label and each further one takes its own row below.
                var buyerNameParts = System.Text.RegularExpressions.Regex.Split(project.ProjectInformation.Buyer.Name, "\r\n?|\n").Where(curr => !string.IsNullOrWhiteSpace(curr)).Select(curr => curr.Trim()).ToList();
                projectInfoWorksheet.SetCellValue(currentLine++, 2, buyerNameParts.FirstOrDefault()); // Value, first line
                foreach (var buyerNamePartAfterFirst in buyerNameParts.Skip(1)) // Following values if any
                {
                    projectInfoWorksheet.SetCellValue(currentLine++, 2, buyerNamePartAfterFirst);
                }
            }
            else
            {
                // Even with no name, the label row is consumed so the address rows keep their
                // position.
                currentLine++;
            }

            WritePartyInformationLabelsAndValues(projectInfoWorksheet, project.ProjectInformation.Buyer, ref currentLine);

            // currentLine already points one past the phone row, so adding 2 leaves two empty rows
            // before the bidder header.
            currentLine += 2; // Space between the two lists

            projectInfoWorksheet.Range(currentLine, 1, currentLine, 2).Merge(); // Bidder information label range merge
            projectInfoWorksheet.SetCellBoldWithBottomThinBorder(currentLine, 1);
            projectInfoWorksheet.SetCellBoldWithBottomThinBorder(currentLine, 2);

            // Write bidder data
            var bidder = project.ServiceSpecifications[servSpecIndex]?.Bidder;
            projectInfoWorksheet.SetCellValue(currentLine++, 1, Resource.ExcelExport_ProjectInfo_HeaderBidder);
            projectInfoWorksheet.SetCellValue(currentLine, 1, Resource.ExcelExport_ProjectInfo_PartyInfo_Name); // Label
            if (!string.IsNullOrWhiteSpace(bidder?.Name))
            {
                var bidderNameParts = System.Text.RegularExpressions.Regex.Split(bidder.Name, "\r\n?|\n").Where(curr => !string.IsNullOrWhiteSpace(curr)).Select(curr => curr.Trim()).ToList();
                // At most four name lines are written; any further lines are dropped, unlike the
                // buyer block, which takes as many rows as there are lines.
                for (var i = 0; i < 4 && i < bidderNameParts.Count; i++)
                {
                    projectInfoWorksheet.SetCellValue(currentLine + i, 2, bidderNameParts[i]); // Only four lines for name
                }
            }

            // Always reserves four name rows, so a one-line name leaves three empty rows before
            // the street row.
            currentLine += 4;
            WritePartyInformationLabelsAndValues(projectInfoWorksheet, bidder, ref currentLine);
        }

        // Writes out addresses for Bidder and Buyer
        private static void WritePartyInformationLabelsAndValues(IXLWorksheet projectInfoWorksheet, PartyInformation partyInformation, ref int currentLine)
        {
            projectInfoWorksheet.SetCellValue(currentLine, 1, Resource.ExcelExport_ProjectInfo_PartyInfo_Street); // Label
            projectInfoWorksheet.SetCellValue(currentLine++, 2, partyInformation?.Street);

            projectInfoWorksheet.SetCellValue(currentLine, 1, Resource.ExcelExport_ProjectInfo_PartyInfo_ZipCode); // Label
            projectInfoWorksheet.SetCellValue(currentLine++, 2, partyInformation?.ZipCode);

            projectInfoWorksheet.SetCellValue(currentLine, 1, Resource.ExcelExport_ProjectInfo_PartyInfo_City); // Label
            projectInfoWorksheet.SetCellValue(currentLine++, 2, partyInformation?.City);

            projectInfoWorksheet.SetCellValue(currentLine, 1, Resource.ExcelExport_ProjectInfo_PartyInfo_Country); // Label
            projectInfoWorksheet.SetCellValue(currentLine++, 2, partyInformation?.Country);

            projectInfoWorksheet.SetCellValue(currentLine, 1, Resource.ExcelExport_ProjectInfo_PartyInfo_ContactPerson); // Label
            projectInfoWorksheet.SetCellValue(currentLine++, 2, partyInformation?.ContactPersonName);

            projectInfoWorksheet.SetCellValue(currentLine, 1, Resource.ExcelExport_ProjectInfo_PartyInfo_Email); // Label
            projectInfoWorksheet.SetCellValue(currentLine++, 2, partyInformation?.Email);

            projectInfoWorksheet.SetCellValue(currentLine, 1, Resource.ExcelExport_ProjectInfo_PartyInfo_Phone); // Label
            projectInfoWorksheet.SetCellValue(currentLine++, 2, partyInformation?.Phone);
        }
    }
}
