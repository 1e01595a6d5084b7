using Dravitia.AVA;
using Dravitia.AVA.Contents.ServiceSpecificationContents;
using Dravitia.AVA.Converter;
using Dravitia.GAEB;
using Dravitia.GAEB.GAEBXML.Schemas.V3_2.Y2013;
using System;
using System.Collections.Generic;

namespace Dravitia.REB.X31
{
    /// <summary>
    /// Records which generated position belongs to which GAEB position; all other hooks do nothing.
    /// </summary>
    internal class GaebXmlV32ConverterPlugin : IConverterPlugin
    {
        /// <summary>
        /// This dictionary can be used in the GaebXmlV32Parser, after this base converter
        /// has been executed, to resolve which GAEB Xml position is for which AVA ServiceSpecification position
        /// </summary>
        public Dictionary<tgItem, Position> PositionsByGaebPosition { get; } = new Dictionary<tgItem, Position>();

        /// <summary>
        /// This dictionary can be used in the GaebXmlV32Parser, after this base converter
        /// has been executed, to resolve which GAEB XML markup position is for which AVA ServiceSpecification position
        /// </summary>
        public Dictionary<tgMarkupItem, Position> PositionsByGaebMarkupPosition { get; } = new Dictionary<tgMarkupItem, Position>();

        /// <summary>
        /// No work is needed at conversion end.
        /// </summary>
        public void HandleConversionEnd(Project project, GAEB_File gaebFile)
        {
        }

        public void HandleConversionStart(Project project, GAEB_File gaebFile)
        {
        }

        public void HandleExecutionDescriptionEnd(ExecutionDescription executionDescription, object gaebExecutionDescription)
        {
        }

        public void HandleExecutionDescriptionStart(ExecutionDescription executionDescription, object gaebExecutionDescription)
        {
        }

        public void HandleGroupEnd(ServiceSpecificationGroup group, object gaebGroup)
        {
        }

        public void HandleGroupStart(ServiceSpecificationGroup group, object gaebGroup)
        {
        }

        public void HandleNoteTextEnd(NoteText noteText, object gaebNoteText)
        {
        }

        public void HandleNoteTextStart(NoteText noteText, object gaebNoteText)
        {
        }

        /// <summary>
        /// Only regular and markup items are accepted; any other object means the plugin was used
        /// with an unsupported schema version.
        /// </summary>
        public void HandlePositionEnd(Position position, object gaebPosition)
        {
            var gaebRegularPosition = gaebPosition as tgItem;
            var gaebMarkupPosition = gaebPosition as tgMarkupItem;
            if (gaebRegularPosition == null && gaebMarkupPosition == null)
            {
                throw new InvalidOperationException($"This plugin is strictily for working with GAEB XML V3.2 Y2013 versions");
            }
            if (gaebRegularPosition != null)
            {
                // Dictionary.Add throws if the same GAEB item is reported twice.
                this.PositionsByGaebPosition.Add(gaebRegularPosition, position);
            }
            else
            {
                // A markup item goes to its own map so regular and markup lookups never mix.
                this.PositionsByGaebMarkupPosition.Add(gaebMarkupPosition, position);
            }
        }

        public void HandlePositionStart(Position position, object gaebPosition)
        {
        }

        public void HandleRebuildItemNumberSchemaEnd(Project project)
        {
        }

        public void HandleRebuildItemNumberSchemaStart(Project project)
        {
        }
    }
}
