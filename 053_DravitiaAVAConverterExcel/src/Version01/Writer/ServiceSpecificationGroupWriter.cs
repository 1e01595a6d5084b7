/*
 * Writes one service specification group into the overview worksheet: a header row, every child
 * element through ElementWriter, one blank row, then a bold footer row whose formulas total the
 * children. The row counter is passed by ref and shared with ElementWriter, so the caller
 * continues from the footer's position. Totals propagate by reference ids: the footer sums column
 * J of every row whose column L holds this group's Id, and a non-alternative footer writes its own
 * total into J and its parent's reference into L so the enclosing group's SUMIF includes it.
 */
using Dravitia.AVA.Contents.ServiceSpecificationContents;
using Dravitia.AVA.Interfaces;
using ClosedXML.Excel;

namespace Dravitia.AVA.Converter.Excel.Version01.Writer
{
    public class ServiceSpecificationGroupWriter
    {
        private readonly IXLWorksheet _overviewWorksheet;
        private readonly bool _writePrices;
        private readonly ElementWriter _elementWriter;

        public ServiceSpecificationGroupWriter(IXLWorksheet overviewWorksheet, bool writePrices, ElementWriter elementWriter)
        {
            _overviewWorksheet = overviewWorksheet;
            _writePrices = writePrices;
            _elementWriter = elementWriter;
        }

        /// <summary>
        /// On return lineNumber points at the footer row; for example, a header at row 5 with
        /// children that leave the counter at 8 puts the footer on row 9 and outlines rows 5 to 8.
        /// </summary>
        public void WriteServSpecGroup(Contents.ServiceSpecificationContents.ServiceSpecificationGroup servSpecGroup, ref int lineNumber, string referenceParent)
        {
            int firstLine = lineNumber;

            WriteServSpecGroupHeader(servSpecGroup, lineNumber);

            foreach (IElement element in servSpecGroup.Elements)
            {
                // Children get this group's Id as their parent reference, the value the footer's
                // SUMIF matches.
                _elementWriter.WriteSingleElement(element,
                    ref lineNumber,
                    servSpecGroup.Id.ToString());
            }

            // add an empty row (after the last element of this service specification)
            lineNumber++;

            int lastLine = lineNumber - 1;

            WriteServSpecGroupFooter(servSpecGroup, lineNumber,
                referenceParent);

            // group all items of this service specification
            _overviewWorksheet.Rows(firstLine, lastLine).Group();
        }

        private void WriteServSpecGroupHeader(Contents.ServiceSpecificationContents.ServiceSpecificationGroup servSpecGroup, int lineNumber)
        {
            string kindOfSpecGroup = servSpecGroup.PriceType == PriceType.Alternative
                ? Resource.ExcelExport_Text_ServSpecGroupAlternative
                : Resource.ExcelExport_Text_ServSpecGroup;

            _overviewWorksheet.SetCellValue(lineNumber, 1, kindOfSpecGroup);
            _overviewWorksheet.SetCellValue(lineNumber, 2, servSpecGroup.ItemNumber.ToString());
            _overviewWorksheet.SetCellValue(lineNumber, 3, ExcelWriterHelpers.TruncateStringToExcelMaxLengthIfRequired(servSpecGroup.ShortText));

            // avoiding hidden column problems
            _overviewWorksheet.SetCellFormula(lineNumber, 11, "\"\"");
        }

        private void WriteServSpecGroupFooter(Contents.ServiceSpecificationContents.ServiceSpecificationGroup servSpecGroup, int lineNumber,
            string referenceParent)
        {
            // Set footer to bold
            _overviewWorksheet.Row(lineNumber).Style.Font.Bold = true;

            for (int index = 1; index <= 11; index++)
            {
                _overviewWorksheet.Cell(lineNumber, index).Style.Border.TopBorder = XLBorderStyleValues.Thin;
            }

            // prepare localized label
            string label = servSpecGroup.PriceType == PriceType.Alternative
                ? Resource.ExcelExport_Text_ServSpecGroupSumAlternative
                : Resource.ExcelExport_Text_ServSpecGroupSum;

            _overviewWorksheet.SetCellValue(lineNumber, 1, label);

            _overviewWorksheet.SetCellValue(lineNumber, 2, servSpecGroup.ItemNumber.ToString());
            _overviewWorksheet.SetCellValue(lineNumber, 3, servSpecGroup.ShortText);

            if (_writePrices && servSpecGroup.DeductionFactor != 0)
            {
                _overviewWorksheet.SetCellValue(lineNumber, 9, servSpecGroup.DeductionFactor);
            }

            string referenceIdColumn = ExcelExtensions.ToExcelColumnName(12);
            string gesamtpreisColumn = ExcelExtensions.ToExcelColumnName(10);

            // Yields a formula of the form SUMIF(L:L, id, J:J) in column H; the footer's own L
            // cell holds the parent reference, not this Id, so the footer never counts itself.
            string computedGesamtpreisFormula =
                $"=SUMIF({referenceIdColumn}:{referenceIdColumn},\"{servSpecGroup.Id}\",{gesamtpreisColumn}:{gesamtpreisColumn})";
            _overviewWorksheet.SetCellFormula(lineNumber, 8, computedGesamtpreisFormula);

            // Alternative groups leave J and L empty, so their sum shows in H but never reaches
            // the parent's total.
            if (servSpecGroup.PriceType != PriceType.Alternative)
            {
                // if it's not an alternative, we need to recompute the total price
                // by applying the deduction factor to the total price
                string totalPriceFormula = "=" +
                    ExcelExtensions.ToExcelCellReference(lineNumber, 8, false) +
                    "*(1-" +
                    ExcelExtensions.ToExcelCellReference(lineNumber, 9, false) +
                    ")";
                // With 1000 in H and 0.05 in I, J becomes 1000*(1-0.05) = 950.
                _overviewWorksheet.SetCellFormula(lineNumber, 10, totalPriceFormula);

                _overviewWorksheet.SetCellValue(lineNumber, 12, referenceParent);
            }

            _overviewWorksheet.SetCellValue(lineNumber, 13, servSpecGroup.Id.ToString());
        }
    }
}
