/*
 * Writes one note-text row into the overview worksheet at a row the caller picks. The row holds
 * the type label, the truncated short text and the id in the Id column. When long-text output is
 * on, it also holds the truncated long text and a VAT formula. The method never advances the row
 * number, so the caller must move to the next row itself.
 */
using ClosedXML.Excel;
using Dravitia.AVA.Contents.ServiceSpecificationContents;

namespace Dravitia.AVA.Converter.Excel.Version01.Writer
{
    public class NoteTextWriter
    {
        private readonly IXLWorksheet _overviewWorksheet;
        private readonly bool _writeLongText;

        public NoteTextWriter(IXLWorksheet overviewWorksheet, bool writeLongText)
        {
            _overviewWorksheet = overviewWorksheet;
            _writeLongText = writeLongText;
        }

        public void WriteNoteText(NoteText noteText, int lineNumber)
        {
            _overviewWorksheet.SetCellValue(lineNumber, (int)ExcelColumns.Type, Resource.ExcelExport_Text_NoteText); // Type
            _overviewWorksheet.SetCellValue(lineNumber, (int)ExcelColumns.ShortText, ExcelWriterHelpers.TruncateStringToExcelMaxLengthIfRequired(noteText.ShortText)); // Short name
            if (_writeLongText)
            {
                _overviewWorksheet.SetCellValue(lineNumber, (int)ExcelColumns.LongText, ExcelWriterHelpers.TruncateStringToExcelMaxLengthIfRequired(noteText.LongText)); // Long text
                // The formula evaluates to an empty string, so the VAT cell holds an empty formula
                // result rather than staying blank; this happens only when long text is written.
                _overviewWorksheet.SetCellFormula(lineNumber, (int)ExcelColumns.Vat, "\"\"");
            }

            _overviewWorksheet.SetCellValue(lineNumber, (int)ExcelColumns.Id, noteText.Id.ToString()); // Id
        }
    }
}
