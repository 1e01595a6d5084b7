/*
 * A note text element: opening and closing flags, short, long and HTML long text, an addition
 * type, a standardized description and Oenorm properties.
 */
using System.ComponentModel;
using Dravitia.AVA.IO.Dto.v1.Interfaces;

namespace Dravitia.AVA.IO.Dto.v1.Contents.ServiceSpecificationContents
{
    public class NoteTextDto : IElementDto
    {
        public bool IsOpeningText { get; set; }

        public bool IsClosingText { get; set; }

        public string ShortText { get; set; }

        public AdditionTypeDto AdditionType { get; set; }

        public string LongText { get; set; }

        public string HtmlLongText { get; set; }

        public string Identifier { get; set; }

        public StandardizedDescriptionDto StandardizedDescription { get; set; }

        /// <summary>
        /// Fixed for the type, so every note text reports the same ElementType string.
        /// </summary>
        public override string ElementType => "NoteTextDto";

        public string DescriptionId { get; set; }

        public OenormNoteTextPropertiesDto OenormNoteTextProperties { get; set; }

        /// <summary>
        /// Marked read-only as metadata only, and the setter remains public.
        /// </summary>
        [ReadOnly(true)]
        public bool HasBidderCommentInHtmlLongText { get; set; }
    }
}
