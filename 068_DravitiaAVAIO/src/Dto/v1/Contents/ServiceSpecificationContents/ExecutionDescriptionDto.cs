/*
 * An element made of a label, an identifier and a list of note text blocks.
 */
using System.Collections.Generic;
using Dravitia.AVA.IO.Dto.v1.Interfaces;

namespace Dravitia.AVA.IO.Dto.v1.Contents.ServiceSpecificationContents
{
    public class ExecutionDescriptionDto : IElementDto
    {
        public List<NoteTextDto> Blocks { get; set; }

        public string Label { get; set; }

        public string Identifier { get; set; }

        /// <summary>
        /// Fixed for the type, so every instance reports the same ElementType string.
        /// </summary>
        public override string ElementType => "ExecutionDescriptionDto";
    }
}
