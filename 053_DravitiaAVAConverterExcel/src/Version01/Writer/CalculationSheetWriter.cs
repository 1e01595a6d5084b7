/*
 * Builds a worksheet in which each row ties an item reference from the chosen service
 * specification to a price component and a price formula. The unit text on each row is pulled live
 * from the overview sheet by formula. The constructor only stores its inputs.
 * WriteCalculationSheet creates the sheet and then runs the formatting, row writing and validation
 * steps, all through the shared _calculationWorksheet field. Every overview range used here runs
 * from overview row 4 to the last overview line passed in, so the overview must be written first.
 */
using ClosedXML.Excel;
using Dravitia.AVA;
using Dravitia.AVA.Contents.ServiceSpecificationContents;
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;

namespace Dravitia.AVA.Converter.Excel.Version01.Writer
{
    public class CalculationSheetWriter
    {
        private readonly IXLWorkbook _excelDocument;

        private readonly Project _project;
        private readonly int _servSpecIndex;

        private readonly string _overviewWorksheetName;
        /// <summary>
        /// Last overview row that holds data; it bounds the overview lookup and highlight ranges,
        /// so overview rows below it are never matched.
        /// </summary>
        private readonly int _lastLineUsedInOverview;
        private readonly bool _writePrices;
        private readonly string _brandingUrl;

        /// <summary>
        /// Null until CreateCalculationWorksheet runs; every later step writes through it, so
        /// WriteCalculationSheet calls that first.
        /// </summary>
        private IXLWorksheet _calculationWorksheet;

        public CalculationSheetWriter(IXLWorkbook excelDocument, Project project, int servSpecIndex, string overviewWorksheetName, int lastLineUsedInOverview, bool writePrices, string brandingUrl)
        {
            _excelDocument = excelDocument;

            _project = project;
            _servSpecIndex = servSpecIndex;

            _overviewWorksheetName = overviewWorksheetName;
            _lastLineUsedInOverview = lastLineUsedInOverview;
            _writePrices = writePrices;
            _brandingUrl = brandingUrl;
        }

        private void CreateCalculationWorksheet()
        {
            _calculationWorksheet = _excelDocument.AddWorksheet(Resource.ExcelExport_Calculation_SheetName);
        }

        internal void WriteCalculationSheet()
        {
            CreateCalculationWorksheet();

            ExcelWriterHelpers.WriteHeaderAndFooterTextToCurrentWorksheet_Landscape(_calculationWorksheet, string.Format(Resource.ExcelExport_CalculationSheet_HeaderText, _overviewWorksheetName), _brandingUrl);
            _calculationWorksheet.SheetView.Freeze(1, 0);
            SetWorksheetStylesAndFormats();
            SetColumnWidths();
            AddConditionalFormattingForInvalidItemNumbers();
            WriteCalculationEntries();
            CreateDropdownSelectForPriceComponents();
            WritePositionReferencesForDataValidation();
        }

        private void SetWorksheetStylesAndFormats()
        {
            // Column 6 holds the list behind the column 1 dropdown, so it stays hidden.
            _calculationWorksheet.Column(6).Hide();

            ExcelExtensions.SetCellValue(_calculationWorksheet, 1, 1, Resource.ExcelExport_Header_Reference);
            ExcelExtensions.SetCellValue(_calculationWorksheet, 1, 2, Resource.ExcelExport_Calculation_CommentLabelName);
            ExcelExtensions.SetCellValue(_calculationWorksheet, 1, 3, Resource.ExcelExport_Calculation_PriceComponentLabelName);
            ExcelExtensions.SetCellValue(_calculationWorksheet, 1, 4, Resource.ExcelExport_Calculation_ResultLabelName);
            ExcelExtensions.SetCellValue(_calculationWorksheet, 1, 5, Resource.ExcelExport_Header_UnitTag);

            //Header
            _calculationWorksheet.Row(1).Style.Font.Bold = true;
            ExcelExtensions.SetCellBoldWithBottomThinBorder(_calculationWorksheet, 1, 1);
            ExcelExtensions.SetCellBoldWithBottomThinBorder(_calculationWorksheet, 1, 2);
            ExcelExtensions.SetCellBoldWithBottomThinBorder(_calculationWorksheet, 1, 3);
            ExcelExtensions.SetCellBoldWithBottomThinBorder(_calculationWorksheet, 1, 4);
            ExcelExtensions.SetCellBoldWithBottomThinBorder(_calculationWorksheet, 1, 5);

            // Item number column format
            ExcelExtensions.SetColumnNumberFormat(_calculationWorksheet, 1, "@");

            // Result column format
            _calculationWorksheet.Column(4).Style.Alignment.Horizontal = XLAlignmentHorizontalValues.Right;
            // Two decimals with thousands separators, plus the trimmed currency as a quoted
            // literal when one is set; e.g. CurrencyShort " EUR " gives #,##0.00" EUR", so 1234.5
            // shows as 1,234.50 EUR, while a blank currency leaves #,##0.00.
            var itemPriceNumberFormat = "#,##0.00" + (string.IsNullOrWhiteSpace(_project.ProjectInformation.CurrencyShort) ? string.Empty : "\" " + _project.ProjectInformation.CurrencyShort.Trim() + "\"");
            ExcelExtensions.SetColumnNumberFormat(_calculationWorksheet, 4, itemPriceNumberFormat);
            _calculationWorksheet.Column(5).Style.Alignment.Horizontal = XLAlignmentHorizontalValues.Left;

            _calculationWorksheet.Row(1).Style.Alignment.Horizontal = XLAlignmentHorizontalValues.Left;
        }

        private void SetColumnWidths()
        {
            _calculationWorksheet.Column(1).Width = 15;
            _calculationWorksheet.Column(2).Width = 76;
            _calculationWorksheet.Column(3).Width = 20;
            _calculationWorksheet.Column(4).Width = 15;
            _calculationWorksheet.Column(5).Width = 12;
        }

        private void AddConditionalFormattingForInvalidItemNumbers()
        {
            var referencesInOverview = ExcelExtensions.ToExcelCellRange(_overviewWorksheetName, 4, 2, _lastLineUsedInOverview, 2, true);
            var selectedCellReference = ExcelExtensions.ToExcelCellReference(2, 1);

            // True only for a non-blank cell whose SUMPRODUCT count of equal overview cells is
            // below 1; e.g. a reference found twice counts 2 and stays unfilled, one found nowhere
            // counts 0 and is filled.
            var formula = "=AND(NOT(ISBLANK(" + selectedCellReference + ")),SUMPRODUCT((" + referencesInOverview + "=" + selectedCellReference + ")*1)<1)";

            // The formula names row 2, column 1, which is the first cell of this range covering
            // rows 2 to 1,000,000.
            var cf = _calculationWorksheet.Range(2, 1, 1000000, 1).AddConditionalFormat();
            cf.Style.Fill.BackgroundColor = XLColor.FromArgb(255, 255, 199, 206);
            cf.Values.Add(new XLFormula(formula));
        }

        private void WriteCalculationEntries()
        {
            int lineNumberInCalculation = 2;
            var overviewItemNumberRange = ExcelExtensions.ToExcelCellRange(_overviewWorksheetName, 4, 2, _lastLineUsedInOverview, 6, true);

            foreach (var position in _project.ServiceSpecifications[_servSpecIndex].RecursiveElements().OfType<Position>())
            {
                var itemReferenceToLookup = position.ItemNumber.ToString();

                // With prices enabled, a position with any labour value or price component value
                // gets one row per value; this branch runs before the blank-reference check, so
                // such rows are written even when the item number text is blank.
                if (_writePrices
                    && (position.PriceComponents.Any(curr => curr.Values.Any())
                        || position.LabourComponents.Values.Any()))
                {
                    // Labour values come first, as Result times hourly wage, then each value of
                    // each price component as its Result alone; invariant culture keeps a decimal
                    // point in the formula text. E.g. labour 2.5 at wage 48 gives =2.5*48, and a
                    // price value of 12.75 gives =12.75.
                    var comp = position.LabourComponents.Values.Select(curr => new { Formula = curr.Result.ToString(CultureInfo.InvariantCulture) + "*" + position.LabourComponents.HourlyWage.ToString(CultureInfo.InvariantCulture), Comp = position.LabourComponents.Label })
                        .Concat(position.PriceComponents.Select(curr => new { Comp = curr.Label, curr.Values }).SelectMany(curr => curr.Values.Select(val => new { Formula = val.Result.ToString(CultureInfo.InvariantCulture), Comp = curr.Comp })))
                        .Select(curr => new { Formula = "=" + curr.Formula, curr.Comp })
                        .ToList();

                    foreach (var elem in comp)
                    {
                        WriteSingleCalculationPositionLine(itemReferenceToLookup, overviewItemNumberRange, lineNumberInCalculation, elem.Formula, elem.Comp);
                        lineNumberInCalculation++;
                    }

                    continue;
                }

                // Unpriced positions without an item number get no row and do not advance the row
                // counter.
                if (string.IsNullOrWhiteSpace(itemReferenceToLookup))
                {
                    continue;
                }

                WriteSingleCalculationPositionLine(itemReferenceToLookup, overviewItemNumberRange, lineNumberInCalculation);
                lineNumberInCalculation++;
            }
        }

        private void CreateDropdownSelectForPriceComponents()
        {
            // Project info sheet, column 2, rows 3 to 3 plus the price component count; e.g. four
            // components give rows 3 to 7.
            var referencesForDropdown = ExcelExtensions.ToExcelCellRange(Resource.ExcelWriter_ProjectInfo_SheetName, 3, 2, 3 + _project.ProjectInformation.PriceComponents.Count, 2, true);

            var ws = _calculationWorksheet;
            var dv = ws.Range(2, 3, 10000, 3).CreateDataValidation();

            dv.List(referencesForDropdown, true);
        }

        private void WritePositionReferencesForDataValidation()
        {
            // Distinct non-blank item numbers in enumeration order, so a reference shared by
            // several positions is listed once.
            var positionReferences = _project.ServiceSpecifications[_servSpecIndex].RecursiveElements().OfType<Position>()
                .Select(curr => curr.ItemNumber.ToString())
                .Where(curr => !string.IsNullOrWhiteSpace(curr))
                .Distinct()
                .ToList();

            // With no references there is no list, so column 1 gets no validation.
            if (positionReferences.Count == 0)
            {
                return;
            }

            for (var i = 0; i < positionReferences.Count; i++)
            {
                // Row i+1 of hidden column 6, so e.g. three references fill rows 1 to 3.
                ExcelExtensions.SetCellValue(_calculationWorksheet, i + 1, 6, positionReferences[i]);
            }

            var positionRefernceRange = ExcelExtensions.ToExcelCellRange(1, 6, positionReferences.Count, 6, true);
            var ws = _calculationWorksheet;
            var dv = ws.Range(2, 1, 10000, 1).CreateDataValidation();

            dv.List(positionRefernceRange, true);
        }

        private void WriteSingleCalculationPositionLine(string positionReference, string rangeReferencesUnitTagsInOverview, int lineNumber, string priceFormula = null, string priceComponent = null)
        {
            // Write VALUE-EQUAL IF ERROR formula into cell so that item doesn't bring up an error when not found
            var referenceCell = ExcelExtensions.ToExcelCellReference(lineNumber, 1);
            int explanationColNumber = 5;
            // Exact-match lookup of the column 1 reference in overview column 2, reading the fifth
            // column of the range, which is overview column 6.
            var vlookupReference = "VLOOKUP(" + referenceCell + "," + rangeReferencesUnitTagsInOverview + "," + explanationColNumber + ",FALSE)";
            // A missing reference yields an empty string instead of #N/A, and appending "" turns
            // any found value into text.
            var VLOOKUPIfNotFound = "IF(ISNA(" + vlookupReference + "),\"\"," + vlookupReference + ")&\"\"";
            // A blank reference yields an empty string; because the formula reads column 1,
            // editing the reference there updates this cell.
            var valueEqualIfError = "=IF(ISBLANK(" + referenceCell + "),\"\"," + VLOOKUPIfNotFound + ")";

            ExcelExtensions.SetCellValue(_calculationWorksheet, lineNumber, 1, positionReference);
            ExcelExtensions.SetCellFormula(_calculationWorksheet, lineNumber, 5, valueEqualIfError);

            if (!string.IsNullOrWhiteSpace(priceFormula))
            {
                ExcelExtensions.SetCellFormula(_calculationWorksheet, lineNumber, 4, priceFormula);
            }
            if (!string.IsNullOrWhiteSpace(priceComponent))
            {
                ExcelExtensions.SetCellValue(_calculationWorksheet, lineNumber, 3, priceComponent);
            }
        }
    }
}
