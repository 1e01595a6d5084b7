/*
 * Passes one service specification element to the writer for its runtime type, and all of these
 * writers target the same overview worksheet. The caller's row counter is advanced once before
 * dispatch. The position, group and execution description writers take the counter by reference,
 * so they can move it further.
 */
using ClosedXML.Excel;
using Dravitia.AVA.Abstracts;
using Dravitia.AVA.Contents.ServiceSpecificationContents;
using Dravitia.AVA.Interfaces;
using System;

namespace Dravitia.AVA.Converter.Excel.Version01.Writer
{
    public class ElementWriter
    {
        private readonly PositionWriter _positionWriter;
        private readonly NoteTextWriter _noteTextWriter;
        private readonly ExecutionDescriptionWriter _executionDescriptionWriter;
        private readonly ServiceSpecificationGroupWriter _serviceSpecificationGroupWriter;
        /// <summary>
        /// Each sub-writer is built once and reused for every element, and the group writer
        /// receives this instance.
        /// </summary>
        public ElementWriter(IXLWorksheet overviewWorksheet, bool writeLongText, bool writePrices)
        {
            _positionWriter = new PositionWriter(overviewWorksheet, writeLongText, writePrices);
            _noteTextWriter = new NoteTextWriter(overviewWorksheet, writeLongText);
            _executionDescriptionWriter = new ExecutionDescriptionWriter(overviewWorksheet, writeLongText);
            _serviceSpecificationGroupWriter = new ServiceSpecificationGroupWriter(overviewWorksheet, writePrices, this);
        }

        public void WriteSingleElement(IElement element, ref int lineNumber, string referenceParent)
        {
            // Every element starts on the row after the current one; a null element writes nothing
            // but still uses that row.
            lineNumber++;

            if (element is Position position)
            {
                _positionWriter.WritePosition(position, ref lineNumber, referenceParent);
            }
            else if (element is ServiceSpecificationGroup group)
            {
                _serviceSpecificationGroupWriter.WriteServSpecGroup(group, ref lineNumber, referenceParent);
            }
            else if (element is NoteText noteText)
            {
                // A note text gets the row by value, so it takes exactly one row.
                _noteTextWriter.WriteNoteText(noteText, lineNumber);
            }
            else if (element is ExecutionDescription execDescr)
            {
                _executionDescriptionWriter.WriteExecutionDescription(execDescr, ref lineNumber);
            }
            else if (element != null)
            {
                // Any other non-null type stops the export with an exception naming that type.
                throw new NotImplementedException(string.Format(Resource.ExcelExport_Error_ElementToSerializeNotImplemented, nameof(IElement), element.GetType()));
            }
        }
    }
}
