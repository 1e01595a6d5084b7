/*
 * Reads bidder and buyer address blocks from the project info worksheet, whose name comes from
 * Config cell B5; the constructor selects that sheet and throws InvalidDataException when it is
 * missing. The start row of each block is derived from the sheet's merged ranges. The name lines
 * are collected first, then ReadPartyInfoDetails reads the fixed address rows in column B. A block
 * that comes out entirely empty is returned or stored as null.
 */
using ClosedXML.Excel;
using Dravitia.AVA.Contents;
using Dravitia.AVA.Converter.Shared;
using System;
using System.IO;
using System.Linq;

namespace Dravitia.AVA.Converter.Excel.Version01.Reader
{
    public class PartyInformationReader
    {
        private readonly XLWorkbook _excelDocument;
        private IXLWorksheet _projectInfoWorksheet;
        public PartyInformationReader(XLWorkbook excelDocument)
        {
            _excelDocument = excelDocument ?? throw new ArgumentNullException(nameof(excelDocument));
            SelectOverviewWorksheet();
        }

        private void SelectOverviewWorksheet()
        {
            var configWorksheet = _excelDocument.Worksheet("Config");
            var projectInfoWorksheetName = configWorksheet.Cell(5, 2).GetValue<string>();
            if (_excelDocument.Worksheets.All(ws => ws.Name != projectInfoWorksheetName))
            {
                throw new InvalidDataException(Resource.Reader_ReadExcel_Missing_Project_Info_Worksheet_cannot_read_the_file);
            }
            _projectInfoWorksheet = _excelDocument.Worksheet(projectInfoWorksheetName);
        }

        /// <summary>
        /// The start row is one below the highest row covered by any merged range; Max needs at
        /// least one merged range on the sheet.
        /// </summary>
        public PartyInformation ReadBidderInformation()
        {
            // Bidder details start in the row after the last merged range
            var lineNumber = _projectInfoWorksheet.MergedRanges.SelectMany(r => r.Rows().Select(row => row.RowNumber())).Max() + 1;

            var bidderDetails = new PartyInformation();

            // First four lines are bidder name
            var name = string.Empty;
            // Joins four rows with newlines; Trim strips blank lines at the ends, and lineNumber
            // finishes on the street row.
            for (var i = 0; i < 4; i++)
            {
                name += _projectInfoWorksheet.GetCellValueAsString(lineNumber++, 2) + Environment.NewLine;
            }
            bidderDetails.Name = name.Trim();

            ReadPartyInfoDetails(bidderDetails, ref lineNumber);

            return PartyInformationUtilities.ReturnNullWhenAllEmpty(bidderDetails);
        }

        /// <summary>
        /// Takes the top row of the second merged range in enumeration order and starts one row
        /// below it. With fewer than two ranges, FirstOrDefault yields 0, so reading starts at row
        /// 1.
        /// </summary>
        public void ReadBuyerInformation(ProjectInformation projectInfo)
        {
            // Buyer details start after the second merged range
            // We ignore the headline row
            var lineNumber = _projectInfoWorksheet.MergedRanges.Select(r => r.Rows().Select(row => row.RowNumber()).Min()).Skip(1).FirstOrDefault() + 1;

            if (projectInfo.Buyer == null)
            {
                projectInfo.Buyer = new PartyInformation();
            }

            var buyerDetails = projectInfo.Buyer;

            // Cleared so a Buyer that already exists does not keep or accumulate an older name.
            buyerDetails.Name = string.Empty;

            var safetyNetWhileLoop = 0;
            var lineIsEmpty = false;
            // Collects non-blank column B lines as the name. lineIsEmpty becomes true when column
            // A of the next row has content, which ends the name, and the counter caps the loop at
            // 100 rows.
            while (!lineIsEmpty && safetyNetWhileLoop < 100)
            {
                var nameLine = _projectInfoWorksheet.Cell(lineNumber++, 2).GetValue<string>();
                if (!string.IsNullOrWhiteSpace(nameLine))
                {
                    buyerDetails.Name = buyerDetails.Name + nameLine + Environment.NewLine;
                }
                lineIsEmpty = !_projectInfoWorksheet.Cell(lineNumber, 1).IsEmpty();
                safetyNetWhileLoop++;
            }
            buyerDetails.Name = buyerDetails.Name?.Trim();

            ReadPartyInfoDetails(buyerDetails, ref lineNumber);

            projectInfo.Buyer = PartyInformationUtilities.ReturnNullWhenAllEmpty(buyerDetails);
        }

        /// <summary>
        /// Reads seven consecutive column B rows, from street to phone; lineNumber advances past
        /// six of them and finishes on the phone row.
        /// </summary>
        private void ReadPartyInfoDetails(PartyInformation partyInfo, ref int lineNumber)
        {
            // Lines are standard: 
            // line 1 is name, read above
            // 1. street
            partyInfo.Street = _projectInfoWorksheet.GetCellValueAsString(lineNumber++, 2);
            // 2. zip code
            partyInfo.ZipCode = _projectInfoWorksheet.GetCellValueAsString(lineNumber++, 2);
            // 3. city
            partyInfo.City = _projectInfoWorksheet.GetCellValueAsString(lineNumber++, 2);
            // 4. country
            partyInfo.Country = _projectInfoWorksheet.GetCellValueAsString(lineNumber++, 2);
            // 5. contact person
            partyInfo.ContactPersonName = _projectInfoWorksheet.GetCellValueAsString(lineNumber++, 2);
            // 6. email
            partyInfo.Email = _projectInfoWorksheet.GetCellValueAsString(lineNumber++, 2);
            // 7. phone
            partyInfo.Phone = _projectInfoWorksheet.GetCellValueAsString(lineNumber, 2);
        }
    }
}
