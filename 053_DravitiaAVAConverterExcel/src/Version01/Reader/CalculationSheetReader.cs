/*
 * Reads per-position calculation rows from the worksheet named in cell B6 of the Config sheet and
 * appends them as Calculation entries to positions already loaded into the ProjectItemAccessor.
 * ReadCalculationInformation resolves the sheet itself, then scans downward, taking item number,
 * description, cost type and a value or formula from columns A to D. A numeric value in column D
 * is kept as invariant-culture text, so its decimal separator is always a dot; otherwise the
 * cell's formula is taken. Rows without a known item number or without a value or formula are
 * skipped.
 */
using Dravitia.AVA.Contents.ServiceSpecificationContents;
using Dravitia.Common;
using ClosedXML.Excel;
using System;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Threading;

namespace Dravitia.AVA.Converter.Excel.Version01.Reader
{
    internal class CalculationSheetReader
    {
        private readonly XLWorkbook _excelDocument;
        private readonly ProjectItemAccessor _projectAccessor;

        /// <summary>
        /// Resolved by SelectCalculationSheet; stays null until ReadCalculationInformation has run.
        /// </summary>
        private IXLWorksheet _calculationWorksheet;

        public CalculationSheetReader(XLWorkbook excelDocument, ProjectItemAccessor projectAccessor)
        {
            _excelDocument = excelDocument ?? throw new ArgumentNullException(nameof(excelDocument));
            _projectAccessor = projectAccessor ?? throw new ArgumentNullException(nameof(projectAccessor));
        }

        private void SelectCalculationSheet()
        {
            IXLWorksheet configWorksheet = _excelDocument.Worksheet("Config");

            string calculationWorksheetName = configWorksheet.Cell(6, 2).GetValue<string>();

            // Checked beforehand so a missing or misnamed sheet surfaces as InvalidDataException
            // with a localized message.
            if (_excelDocument.Worksheets.All(ws => ws.Name != calculationWorksheetName))
            {
                throw new InvalidDataException(Resource.Reader_ReadExcel_Missing_Calculation_Worksheet_cannot_read_the_file);
            }

            _calculationWorksheet = _excelDocument.Worksheet(calculationWorksheetName);
        }

        internal void ReadCalculationInformation(CancellationToken cancellationToken)
        {
            SelectCalculationSheet();

            // Starts at 1 because the loop increments before reading, so row 1 is never read and
            // the first row processed is 2.
            int line = 1;
            // Counts consecutive blank rows; any non-empty row resets it, so gaps of up to nine
            // rows are tolerated and the tenth blank row in a row ends the scan.
            int emptyLines = 0;
            // If contains at least emptyLines empty lines in a row (or more), stop
            while (emptyLines < 10)
            {
                cancellationToken.ThrowIfCancellationRequested();
                line++;
                string positionNumber = _calculationWorksheet.GetCellValueAsString(line, 1);
                string beschreibung = _calculationWorksheet.GetCellValueAsString(line, 2);
                string kostenart = _calculationWorksheet.GetCellValueAsString(line, 3);

                // Get the formula or value
                string formula = _calculationWorksheet.HasCellValue(line, 4, false)
                    ? _calculationWorksheet.GetCellValueAsDecimal(line, 4, true).ToString(CultureInfo.InvariantCulture)
                    : _calculationWorksheet.HasCellValue(line, 4, true)
                        ? _calculationWorksheet.GetCellFormula(line, 4)
                        : string.Empty;

                if (string.IsNullOrWhiteSpace(positionNumber) &&
                    string.IsNullOrWhiteSpace(beschreibung) &&
                    string.IsNullOrWhiteSpace(kostenart) &&
                    string.IsNullOrWhiteSpace(formula))
                {
                    emptyLines++;
                }
                else
                {
                    emptyLines = 0;

                    if (!string.IsNullOrWhiteSpace(positionNumber) &&
                        !string.IsNullOrWhiteSpace(formula) &&
                        _projectAccessor.PositionsByItemNumber.ContainsKey(positionNumber))
                    {
                        Position referencedPosition = _projectAccessor.PositionsByItemNumber[positionNumber];

                        // A cost type equal to the position's labour label goes to the labour
                        // components; any other cost type, including an empty one, goes to the
                        // price component with that label, or to the first price component when
                        // none matches.
                        if (!string.IsNullOrWhiteSpace(kostenart) && kostenart == referencedPosition.LabourComponents.Label)
                        {
                            // An empty or whitespace description is stored as null.
                            referencedPosition.LabourComponents.Values.Add(new Calculation
                            {
                                Formula = formula,
                                Description = beschreibung.IsNullOrWhiteSpace() ? null : beschreibung
                            });
                        }
                        else
                        {
                            (referencedPosition.PriceComponents.FirstOrDefault(curr => curr.Label == kostenart) ?? referencedPosition.PriceComponents.First()).Values.Add(new Calculation
                            {
                                Formula = formula,
                                Description = beschreibung.IsNullOrWhiteSpace() ? null : beschreibung
                            });
                        }
                    }
                }
            }
        }
    }
}
