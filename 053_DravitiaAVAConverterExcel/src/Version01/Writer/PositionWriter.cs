/*
 * Writes one position row and the rows of its sub-descriptions into the overview worksheet. The
 * position row gets type, item number, texts, quantity and unit. It also gets a unit-price formula
 * that sums matching rows of the calculation sheet, an optional deduction, total formulas, a VAT
 * rate or a reference to the project VAT, the parent id and the own id. lineNumber is passed by
 * ref and, on return, points at the last row written (the position row or its last sub-description
 * row). The caller must step past that row before writing another.
 */
using System.Linq;
using ClosedXML.Excel;
using Dravitia.AVA.Contents.ServiceSpecificationContents;
using Dravitia.AVA.Interfaces;

namespace Dravitia.AVA.Converter.Excel.Version01.Writer
{
    public class PositionWriter
    {
        private readonly IXLWorksheet _overviewWorksheet;
        private readonly bool _writeLongText;
        private readonly bool _writePrices;

        public PositionWriter(IXLWorksheet overviewWorksheet, bool writeLongText, bool writePrices)
        {
            _overviewWorksheet = overviewWorksheet;
            _writeLongText = writeLongText;
            _writePrices = writePrices;
        }

        public void WritePosition(Position position, ref int lineNumber, string referenceParent)
        {
            // Only the base price type counts as a normal position; every other price type is
            // labelled as an alternative position.
            _overviewWorksheet.SetCellValue(lineNumber, (int)ExcelColumns.Type, position.PriceType == PriceType.GrundPreis ? Resource.ExcelExport_Text_Position : Resource.ExcelExport_Text_AlternativePosition); // Type
            _overviewWorksheet.SetCellValue(lineNumber, (int)ExcelColumns.Reference, position.ItemNumber.ToString()); // Item number
            _overviewWorksheet.SetCellValue(lineNumber, (int)ExcelColumns.ShortText, ExcelWriterHelpers.TruncateStringToExcelMaxLengthIfRequired(position.ShortText)); // Short name
            if (_writeLongText)
            {
                _overviewWorksheet.SetCellValue(lineNumber, (int)ExcelColumns.LongText, ExcelWriterHelpers.TruncateStringToExcelMaxLengthIfRequired(position.LongText)); // Long text
            }

            // Without quantity components the cell stays empty, which the total formula treats as
            // 0.
            if (position.QuantityComponents.Any()) // Only write quantity if position has quantity components
            {
                _overviewWorksheet.SetCellValue(lineNumber, (int)ExcelColumns.Quantity, position.Quantity); // Quantity from sum of quantity components
            }

            _overviewWorksheet.SetCellValue(lineNumber, (int)ExcelColumns.UnitTag, position.UnitTag); // Unit short name

            // Unit price cell formula
            // To find the unit price, sum of all calculations with same reference is needed
            if (!string.IsNullOrWhiteSpace(position.ItemNumber.ToString()))
            {
                // Columns 1 and 4 of the calculation sheet hold the item number and the calculated
                // total that the unit-price formula reads.
                var itemNumberColumn = ExcelExtensions.ToExcelColumnName(1);
                var totalSumColumn = ExcelExtensions.ToExcelColumnName(4);
                // Excel needs quotes around sheet names containing spaces in a reference; only
                // spaces are checked here.
                var calculationSheetRef = Resource.ExcelExport_Calculation_SheetName.Contains(" ") ? $"'{Resource.ExcelExport_Calculation_SheetName}'" : Resource.ExcelExport_Calculation_SheetName;
                var itemReferenceStart = ExcelExtensions.ToExcelCellReference(lineNumber, (int)ExcelColumns.Reference, false);
                // For rows 2 to 50000 of the calculation sheet, each row whose item number equals
                // this row's Reference cell adds its total. For example, two rows for the same
                // item with 12 and 8 give a unit price of 20. Rows past 50000 are not counted.
                var unitPriceFormula = $"=SUMPRODUCT(({calculationSheetRef}!{itemNumberColumn}2:{itemNumberColumn}50000={itemReferenceStart})*{calculationSheetRef}!{totalSumColumn}2:{totalSumColumn}50000)";
                _overviewWorksheet.SetCellFormula(lineNumber, (int)ExcelColumns.UnitPrice, unitPriceFormula);
            }

            if (_writePrices && position.DeductionFactor != decimal.Zero)
            {
                _overviewWorksheet.SetCellValue(lineNumber, (int)ExcelColumns.Deduction, position.DeductionFactor); // Unit price deduction factor
            }

            // Total price
            if (position.PriceType != PriceType.AnzahlNachgewiesen) // Don't write sum formula if shown for info only ('anzahl nachgewiesen' = 'amount proven')
            {
                // Formula: Price/Unit * Quantity = Total sum (independent of deduction factor)
                var totalSumFormula = "=" + ExcelExtensions.ToExcelCellReference(lineNumber, (int)ExcelColumns.UnitPrice, false) + "*" + ExcelExtensions.ToExcelCellReference(lineNumber, (int)ExcelColumns.Quantity, false);
                _overviewWorksheet.SetCellFormula(lineNumber, (int)ExcelColumns.TotalPrice, totalSumFormula);

                // Formula: Total price with deducted price (Total sum * deduction)
                var totalSumDeductedFormula = "=" + ExcelExtensions.ToExcelCellReference(lineNumber, (int)ExcelColumns.TotalPrice, false) + "*(1-" + ExcelExtensions.ToExcelCellReference(lineNumber, (int)ExcelColumns.Deduction, false) + ")";
                _overviewWorksheet.SetCellFormula(lineNumber, (int)ExcelColumns.TotalPriceDeducted, totalSumDeductedFormula);
            }

            // Tax rate
            if (position.UseDifferentTaxRate)
            {
                _overviewWorksheet.SetCellValue(lineNumber, (int)ExcelColumns.Vat, position.TaxRate);
            }
            else
            {
                var sumInfoVatLabelFormula = "=" + ExcelExtensions.ToExcelCellReference(2, 2, false);
                _overviewWorksheet.SetCellFormula(lineNumber, (int)ExcelColumns.Vat, sumInfoVatLabelFormula);
            }

            // Rows without totals also get no parent id, so the specification's SUMIF never counts
            // them.
            if (position.PriceType != PriceType.AnzahlNachgewiesen)
            {
                _overviewWorksheet.SetCellValue(lineNumber, (int)ExcelColumns.Parent, referenceParent);
            }

            if (position.AmountToBeEnteredByBidder)
            {
                // Adds an Excel cell comment to the quantity cell; the value itself is written as
                // usual.
                _overviewWorksheet.Cell(lineNumber, (int)ExcelColumns.Quantity).CreateComment().AddText(Resource.ExcelExport_Text_AmountToBeEntereyByBidder);
            }

            _overviewWorksheet.SetCellValue(lineNumber, (int)ExcelColumns.Id, position.Id.ToString()); // Id for back-writing results

            // Each sub-description goes on the next row; the pre-increment leaves lineNumber on
            // the last sub-description row.
            foreach (var subDesc in position.SubDescriptions)
            {
                WriteSubDescription(subDesc, ++lineNumber);
            }
        }

        /// <summary>
        /// Writes an info-only row with no unit, price, deduction, VAT or parent, so it never adds
        /// to any sum. It writes only at the given row and does not move the caller's counter.
        /// </summary>
        private void WriteSubDescription(SubDescription subDesc, int lineNumber)
        {
            _overviewWorksheet.SetCellValue(lineNumber, (int)ExcelColumns.Type, Resource.ExcelExport_Text_SubDescription); // Type
            _overviewWorksheet.SetCellValue(lineNumber, (int)ExcelColumns.Reference, subDesc.Identifier); // Item number
            _overviewWorksheet.SetCellValue(lineNumber, (int)ExcelColumns.ShortText, ExcelWriterHelpers.TruncateStringToExcelMaxLengthIfRequired(subDesc.ShortText)); // Short name
            if (_writeLongText)
            {
                _overviewWorksheet.SetCellValue(lineNumber, (int)ExcelColumns.LongText, ExcelWriterHelpers.TruncateStringToExcelMaxLengthIfRequired(subDesc.LongText)); // Long text
            }

            if (subDesc.QuantityComponents.Any()) // Only write quantity if position has quantity components
            {
                _overviewWorksheet.SetCellValue(lineNumber, (int)ExcelColumns.Quantity, subDesc.Quantity); // Quantity from sum of quantity components
            }

            if (subDesc.AmountToBeEnteredByBidder)
            {
                _overviewWorksheet.Cell(lineNumber, (int)ExcelColumns.Quantity).CreateComment().AddText(Resource.ExcelExport_Text_AmountToBeEntereyByBidder);
            }

            _overviewWorksheet.SetCellValue(lineNumber, (int)ExcelColumns.Id, subDesc.Id.ToString()); // Id for back-writing results
        }
    }
}
