using Dravitia.AVA.Abstracts;
using Dravitia.AVA.Interfaces;

namespace Dravitia.AVA.Contents.ServiceSpecificationContents
{
    /// <summary>
    /// A text element of a service specification (preliminary remark, closing text, ...).
    /// </summary>
    public class NoteText : IdElement, IElement
    {
        public string GaebXmlId { get; set; }

        public string ShortText { get; set; }

        public string LongText { get; set; }

        public string HtmlLongText { get; set; }
    }
}
