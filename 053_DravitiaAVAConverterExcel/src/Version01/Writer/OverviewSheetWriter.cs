/*
 * Builds the overview worksheet for one service specification. It adds and styles the sheet, then
 * writes the project name and VAT into rows 1–2 and the column headers into row 3. The
 * specification row goes at row 4, followed by every element through ElementWriter, and then the
 * sum, VAT and gross-sum rows. WriteOverviewSheet must run before the private helpers, because it
 * creates the worksheet and element writer they use. Row 2, column 2 holds the project VAT, which
 * position rows and the closing rows reference by formula. The return value is the row of the
 * gross-sum line.
 */
using System;
using System.Linq;
using Dravitia.AVA.Contents;
using ClosedXML.Excel;
using Dravitia.AVA.Contents.ServiceSpecificationContents;

namespace Dravitia.AVA.Converter.Excel.Version01.Writer
{
    public class OverviewSheetWriter
    {
        private readonly IXLWorkbook _excelDocument;
        private readonly Project _project;
        private readonly ServiceSpecification _serviceSpecification;
        private readonly bool _writePrices;
        private readonly bool _writeLongText;
        /// <summary>
        /// Set only in WriteOverviewSheet; null until then, like the worksheet field below.
        /// </summary>
        private ElementWriter _elementWriter;
        private IXLWorksheet _overviewWorksheet;

        public OverviewSheetWriter(IXLWorkbook excelDocument, Project project, ServiceSpecification serviceSpecification, bool writePrices, bool writeLongText)
        {
            _excelDocument = excelDocument;
            _project = project;
            _serviceSpecification = serviceSpecification;
            _writePrices = writePrices;
            _writeLongText = writeLongText;
        }

        /// <summary>
        /// Returns the last row written (the gross-sum row), so a caller can place anything further
        /// below it.
        /// </summary>
        public int WriteOverviewSheet(string worksheetName, string brandingUrl)
        {
            _overviewWorksheet = _excelDocument.AddWorksheet(worksheetName);
            _elementWriter = new ElementWriter(_overviewWorksheet, _writeLongText, _writePrices);

            _overviewWorksheet.WriteHeaderAndFooterTextToCurrentWorksheet_Landscape(string.Format(Resource.ExcelExport_HeaderText, worksheetName), brandingUrl);
            _overviewWorksheet.PageSetup.SetPagesWide(1);

            SetColumnAndRowStyles();

            // The second argument also keeps the first three columns visible when scrolling
            // sideways.
            _overviewWorksheet.SheetView.Freeze(3, 3); // Freeze all rows above and include header row

            WriteProjectNameReference();
            WriteProjectTaxRate();

            // Columns 2 to 11 match the eleven columns that get the header border and the sum-row
            // border, so the project name can span the table width.
            _overviewWorksheet.Range(1, 2, 1, 11).Merge(); // Project name range merge

            // Row 4 is the first row under the header; the element writers advance this counter
            // through the ref parameter.
            var lineNumber = 4;
            WriteServiceSpecData(ref lineNumber);

            return lineNumber;
        }

        private void WriteProjectNameReference()
        {
            // Reference the project name from the project info sheet
            var projectInfoWorksheetReference = ExcelExtensions.ToExcelCellReference(Resource.ExcelWriter_ProjectInfo_SheetName, 1, 2, false);
            // Referencing an empty cell would show 0 in Excel; the IF returns an empty string
            // instead, otherwise the project-info cell's value (row 1, column 2 of that sheet,
            // where ProjectInfoSheetWriter writes the name).
            var projectNameFormula = "=IF(" + projectInfoWorksheetReference + "=\"\",\"\"," + projectInfoWorksheetReference + ")";

            _overviewWorksheet.SetCellValue(1, 1, Resource.ExcelExport_LabelProjectName);
            _overviewWorksheet.SetCellFormula(1, 2, projectNameFormula);
        }

        private void WriteProjectTaxRate()
        {
            _overviewWorksheet.SetCellValue(2, 1, Resource.ExcelExport_LabelProjectVAT);
            // A zero rate leaves the cell empty. Formulas that multiply by it then treat it as 0,
            // so the VAT sum becomes 0 and the gross sum equals the net sum.
            if (_serviceSpecification.PriceInformation.TaxRate != 0)
            {
                _overviewWorksheet.SetCellValue(2, 2, _serviceSpecification.PriceInformation.TaxRate);
            }
        }

        private void SetColumnAndRowStyles()
        {
            _overviewWorksheet.Row(3).Style.Font.Bold = true; // Header row
            _overviewWorksheet.Row(1).Style.Font.Bold = true; // First row line

            // Column styles
            _overviewWorksheet.SetColumnNumberFormat((int)ExcelColumns.Reference, "@"); // Id, order nr or position nr
            _overviewWorksheet.SetColumnNumberFormat((int)ExcelColumns.Quantity, "#,##0.000"); // Quantity
            // With CurrencyShort " EUR " the format is #,##0.00" EUR", so 1234.5 shows as 1,234.50
            // EUR; a blank currency gives plain #,##0.00.
            var currencyColumnFormat = "#,##0.00" + (string.IsNullOrWhiteSpace(_project.ProjectInformation.CurrencyShort) ? string.Empty : "\" " + _project.ProjectInformation.CurrencyShort.Trim() + "\"");
            _overviewWorksheet.SetColumnNumberFormat((int)ExcelColumns.TotalPrice, currencyColumnFormat); // Price per position, prior to calculation of discount factor
            _overviewWorksheet.SetColumnNumberFormat((int)ExcelColumns.TotalPriceDeducted, currencyColumnFormat); // Price per position after calculation of discount factor
            _overviewWorksheet.SetColumnNumberFormat((int)ExcelColumns.UnitPrice, currencyColumnFormat); // Unit price prior to calculation of discount factor

            var percentFormat = "#0.00%";
            _overviewWorksheet.SetColumnNumberFormat((int)ExcelColumns.Deduction, percentFormat); // Discount factor
            _overviewWorksheet.SetColumnNumberFormat((int)ExcelColumns.Vat, percentFormat); // Tax rate

            _overviewWorksheet.Cell(2, 2).Style.NumberFormat.Format = percentFormat; // VAT cell for project vat is in a wrong row (model not adjusted for client request), set style manually

            // Parent holds the id of the owning specification and is the range scanned by the
            // SUMIF in the sum row; it is text-formatted so ids are stored as text.
            _overviewWorksheet.Column((int)ExcelColumns.Parent).Hide();
            _overviewWorksheet.SetColumnNumberFormat((int)ExcelColumns.Parent, "@");

            _overviewWorksheet.Column((int)ExcelColumns.Id).Hide(); // Id, used for referencing the results to the model

            // Column widths
            _overviewWorksheet.Column((int)ExcelColumns.Type).Width = 15d;
            _overviewWorksheet.Column((int)ExcelColumns.Reference).Width = 15d;
            _overviewWorksheet.Column((int)ExcelColumns.ShortText).Width = 30d;
            _overviewWorksheet.Column((int)ExcelColumns.LongText).Width = 10d;
            _overviewWorksheet.Column((int)ExcelColumns.Quantity).Width = 9d;
            _overviewWorksheet.Column((int)ExcelColumns.UnitTag).Width = 8d;
            _overviewWorksheet.Column((int)ExcelColumns.UnitPrice).Width = 9d;
            _overviewWorksheet.Column((int)ExcelColumns.Deduction).Width = 9d;
            _overviewWorksheet.Column((int)ExcelColumns.TotalPrice).Width = 12d;
            _overviewWorksheet.Column((int)ExcelColumns.TotalPriceDeducted).Width = 14d;
            _overviewWorksheet.Column((int)ExcelColumns.Vat).Width = 7d;
        }

        /// <summary>
        /// Writes the header row, the specification row at lineNumber and then all elements. It
        /// finishes with three closing rows (net sum, VAT, gross sum) and leaves lineNumber on the
        /// gross-sum row.
        /// </summary>
        private void WriteServiceSpecData(ref int lineNumber)
        {
            _overviewWorksheet.SetCellBottomThinBorder(3, (int)ExcelColumns.Type);
            _overviewWorksheet.SetCellBottomThinBorder(3, (int)ExcelColumns.Reference);
            _overviewWorksheet.SetCellBottomThinBorder(3, (int)ExcelColumns.ShortText);
            _overviewWorksheet.SetCellBottomThinBorder(3, (int)ExcelColumns.LongText);
            _overviewWorksheet.SetCellBottomThinBorder(3, (int)ExcelColumns.Quantity);
            _overviewWorksheet.SetCellBottomThinBorder(3, (int)ExcelColumns.UnitTag);
            _overviewWorksheet.SetCellBottomThinBorder(3, (int)ExcelColumns.UnitPrice);
            _overviewWorksheet.SetCellBottomThinBorder(3, (int)ExcelColumns.Deduction);
            _overviewWorksheet.SetCellBottomThinBorder(3, (int)ExcelColumns.TotalPrice);
            _overviewWorksheet.SetCellBottomThinBorder(3, (int)ExcelColumns.TotalPriceDeducted);
            _overviewWorksheet.SetCellBottomThinBorder(3, (int)ExcelColumns.Vat);

            // Header row
            _overviewWorksheet.SetCellValue(3, (int)ExcelColumns.Type, Resource.ExcelExport_Header_Type);
            _overviewWorksheet.SetCellValue(3, (int)ExcelColumns.Reference, Resource.ExcelExport_Header_Reference);
            _overviewWorksheet.SetCellValue(3, (int)ExcelColumns.ShortText, Resource.ExcelExport_Header_ShortText);
            _overviewWorksheet.SetCellValue(3, (int)ExcelColumns.LongText, Resource.ExcelExport_Overview_Header_LongText);
            _overviewWorksheet.SetCellValue(3, (int)ExcelColumns.Quantity, Resource.ExcelExport_Calculation_Header_Quantity);
            _overviewWorksheet.SetCellValue(3, (int)ExcelColumns.UnitTag, Resource.ExcelExport_Header_UnitTag);
            _overviewWorksheet.SetCellValue(3, (int)ExcelColumns.UnitPrice, Resource.ExcelExport_Header_UnitPrice);
            _overviewWorksheet.SetCellValue(3, (int)ExcelColumns.Deduction, Resource.ExcelExport_Overview_Header_Deduction);
            _overviewWorksheet.SetCellValue(3, (int)ExcelColumns.TotalPrice, Resource.ExcelExport_Header_TotalPrice);
            _overviewWorksheet.SetCellValue(3, (int)ExcelColumns.TotalPriceDeducted, Resource.ExcelExport_Header_TotalPriceDeducted);
            _overviewWorksheet.SetCellValue(3, (int)ExcelColumns.Vat, Resource.ExcelExport_Header_VAT);

            // The specification row reuses the starting lineNumber; its short text is written only
            // when the description is not blank.
            _overviewWorksheet.SetCellValue(lineNumber, (int)ExcelColumns.Type, Resource.ExcelExport_Text_ServiceSpecification);
            if (!string.IsNullOrWhiteSpace(_serviceSpecification.Description))
            {
                _overviewWorksheet.SetCellValue(lineNumber, (int)ExcelColumns.ShortText, _serviceSpecification.Description);
            }

            foreach (var element in _serviceSpecification.Elements)
            {
                // The specification id is passed as the parent reference; PositionWriter stores it
                // in the Parent column, which the SUMIF below matches on.
                _elementWriter.WriteSingleElement(element, ref lineNumber, _serviceSpecification.Id.ToString());
            }

            // The sum row sits one row below wherever lineNumber points after the elements.
            lineNumber++;
            _overviewWorksheet.Row(lineNumber).Style.Font.Bold = true; // Sum info bold
            for (var i = 1; i <= 11; i++)
            {
                _overviewWorksheet.Cell(lineNumber, i).Style.Border.TopBorder = XLBorderStyleValues.Thin; // Thin border above sum info
            }

            _overviewWorksheet.SetCellValue(lineNumber, (int)ExcelColumns.Id, _serviceSpecification.Id.ToString());

            // True when RecursiveElements yields anything at all; with nothing below the
            // specification, no SUMIF and no deduction formula are written.
            var hasPositions = _serviceSpecification.RecursiveElements().Any();
            _overviewWorksheet.SetCellValue(lineNumber, (int)ExcelColumns.Type, Resource.ExcelExport_Text_ServiceSpecificationSum);
            // If there is no flat sum (zero), or prices are not written, the total comes from the
            // positions' formulas. Otherwise the flat sum is written as a fixed value, e.g.
            // FlatSum 5000 with prices on puts 5000 into TotalPrice and the flat-sum marker into
            // UnitPrice.
            if (_serviceSpecification.PriceInformation.FlatSum == decimal.Zero || !_writePrices)
            {
                if (hasPositions)
                {
                    var referenceColumnName = ExcelExtensions.ToExcelColumnName((int)ExcelColumns.Parent);
                    var totalPriceColumnName = ExcelExtensions.ToExcelColumnName((int)ExcelColumns.TotalPriceDeducted);
                    // Sums the already-deducted totals of every row whose Parent cell equals this
                    // specification's id, e.g. two positions with 90 and 60 give 150.
                    var overallPriceFormula = $"=SUMIF({referenceColumnName}:{referenceColumnName},\"{_serviceSpecification.Id}\",{totalPriceColumnName}:{totalPriceColumnName})";
                    _overviewWorksheet.SetCellFormula(lineNumber, (int)ExcelColumns.TotalPrice, overallPriceFormula); // Total sum without discount and without VAT is sum off all contained position discounted
                }
            }
            else
            {
                // Flat sum provided by the service specification
                _overviewWorksheet.SetCellValue(lineNumber, (int)ExcelColumns.UnitPrice, Resource.ExcelExport_FlatSumIndicator);
                _overviewWorksheet.SetCellValue(lineNumber, (int)ExcelColumns.TotalPrice, _serviceSpecification.PriceInformation.FlatSum);
            }

            // A deduction is written only with prices on and a non-zero factor; an empty cell
            // counts as 0 in the formula below, leaving the total unchanged.
            if (_writePrices && _serviceSpecification.DeductionFactor != decimal.Zero)
            {
                _overviewWorksheet.SetCellValue(lineNumber, (int)ExcelColumns.Deduction, _serviceSpecification.DeductionFactor);
            }

            // Net sum after deduction = (1 - deduction) × total, e.g. total 1000 with deduction
            // 0.05 gives 950. Without any elements this cell stays empty, and the VAT and gross
            // formulas then evaluate to 0.
            if (hasPositions)
            {
                var totalPriceCellReference = ExcelExtensions.ToExcelCellReference(lineNumber, (int)ExcelColumns.TotalPrice, false);
                var deductCellReference = ExcelExtensions.ToExcelCellReference(lineNumber, (int)ExcelColumns.Deduction, false);
                var totalPriceDeductFormula = "=(1-" + deductCellReference + ")*" + totalPriceCellReference;
                _overviewWorksheet.SetCellFormula(lineNumber, (int)ExcelColumns.TotalPriceDeducted, totalPriceDeductFormula); // Total price with deducted price
            }

            lineNumber++;

            var projectInfoVatReference = ExcelExtensions.ToExcelCellReference(2, 2, true);
            // Builds a label such as the VAT label followed by "19%" when the project VAT cell
            // holds 0.19.
            var sumInfoVatLabelFormula = "=\"" + Resource.ExcelExport_LabelProjectVAT + " \"&" + projectInfoVatReference + "*100&\"%\"";
            _overviewWorksheet.SetCellFormula(lineNumber, (int)ExcelColumns.Deduction, sumInfoVatLabelFormula);

            // Points to the deducted net sum one row up, used by both the VAT and gross formulas.
            var grossSumReference = ExcelExtensions.ToExcelCellReference(lineNumber - 1, (int)ExcelColumns.TotalPriceDeducted, false);
            var vatSumFormula = "=" + projectInfoVatReference + "*" + grossSumReference;
            // VAT amount = rate × net, e.g. 0.19 × 950 = 180.5. The post-increment moves
            // lineNumber onto the gross-sum row.
            _overviewWorksheet.SetCellFormula(lineNumber++, (int)ExcelColumns.TotalPriceDeducted, vatSumFormula);

            _overviewWorksheet.SetCellBoldWithBottomThinBorder(lineNumber, (int)ExcelColumns.Deduction); // Gross sum label
            _overviewWorksheet.SetCellBoldWithBottomThinBorder(lineNumber, (int)ExcelColumns.TotalPriceDeducted); // Gross sum

            _overviewWorksheet.SetCellValue(lineNumber, (int)ExcelColumns.Deduction, Resource.ExcelExport_LabelGrossSum);
            // Gross = (1 + rate) × net, e.g. 1.19 × 950 = 1130.5.
            var grossSumFormula = "=(1+" + projectInfoVatReference + ")*" + grossSumReference;
            _overviewWorksheet.SetCellFormula(lineNumber, (int)ExcelColumns.TotalPriceDeducted, grossSumFormula);
        }
    }
}
