/*
 * Writes an execution description to the overview as a header row followed by one row for each
 * non-null block. The caller's row counter is taken by reference and ends on the last block row,
 * so the next element starts below it. For example, a header at row 10 with three blocks fills
 * rows 11 to 13 and leaves the counter at 13.
 */
using ClosedXML.Excel;
using Dravitia.AVA.Abstracts;
using Dravitia.AVA.Contents.ServiceSpecificationContents;
using System;

namespace Dravitia.AVA.Converter.Excel.Version01.Writer
{
    public class ExecutionDescriptionWriter
    {
        private readonly IXLWorksheet _overviewWorksheet;
        private readonly bool _writeLongText;

        public ExecutionDescriptionWriter(IXLWorksheet overviewWorksheet, bool writeLongText)
        {
            _overviewWorksheet = overviewWorksheet;
            _writeLongText = writeLongText;
        }

        public void WriteExecutionDescription(ExecutionDescription execDescr, ref int lineNumber)
        {
            _overviewWorksheet.SetCellValue(lineNumber, 1, Resource.ExcelExport_Text_ExecutionDescription);
            _overviewWorksheet.SetCellValue(lineNumber, 3, execDescr.Label);
            _overviewWorksheet.SetCellValue(lineNumber, 2, execDescr.Identifier);

            // Column 13 carries the element's Id as text.
            _overviewWorksheet.SetCellValue(lineNumber, 13, execDescr.Id.ToString());

            foreach (var block in execDescr.Blocks)
            {
                // A null block is skipped without using a row.
                if (block != null)
                {
                    lineNumber++;
                    _overviewWorksheet.SetCellValue(lineNumber, 1, Resource.ExcelExport_Text_ExecutionDescriptionBlock);
                    _overviewWorksheet.SetCellValue(lineNumber, 3, ExcelWriterHelpers.TruncateStringToExcelMaxLengthIfRequired(block.ShortText));

                    // Long text and the column 11 placeholder are written only when long text is
                    // enabled; the short text is always written.
                    if (_writeLongText)
                    {
                        _overviewWorksheet.SetCellValue(lineNumber, 4, ExcelWriterHelpers.TruncateStringToExcelMaxLengthIfRequired(block.LongText));

                        // Fixes a bug in LibreOffice/OpenOffice which throws an exception when a cell merged with 
                        // subsequent cells to the right is empty at the time of import
                        _overviewWorksheet.SetCellFormula(lineNumber, 11, @"""""");
                    }
                }
            }
        }
    }
}
