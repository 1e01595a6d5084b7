using Dravitia.AVA.Contents.ServiceSpecificationContents;
using Dravitia.GAEB;

namespace Dravitia.AVA.Converter
{
    /// <summary>
    /// Hooks into a GAEB conversion (import and export): each element is reported with its GAEB counterpart before
    /// (Start) and after (End) it is filled.
    /// </summary>
    public interface IConverterPlugin
    {
        void HandleConversionStart(Project project, GAEB_File gaebFile);
        void HandleConversionEnd(Project project, GAEB_File gaebFile);
        void HandleExecutionDescriptionStart(ExecutionDescription executionDescription, object gaebExecutionDescription);
        void HandleExecutionDescriptionEnd(ExecutionDescription executionDescription, object gaebExecutionDescription);
        void HandleGroupStart(ServiceSpecificationGroup group, object gaebGroup);
        void HandleGroupEnd(ServiceSpecificationGroup group, object gaebGroup);
        void HandleNoteTextStart(NoteText noteText, object gaebNoteText);
        void HandleNoteTextEnd(NoteText noteText, object gaebNoteText);
        void HandlePositionStart(Position position, object gaebPosition);
        void HandlePositionEnd(Position position, object gaebPosition);
        void HandleRebuildItemNumberSchemaStart(Project project);
        void HandleRebuildItemNumberSchemaEnd(Project project);
    }
}
