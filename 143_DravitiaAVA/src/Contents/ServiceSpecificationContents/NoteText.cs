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

        private string _htmlLongText;

        /// <summary>
        /// Setting the HTML text also sets <see cref="LongText"/> to its plain text.
        /// </summary>
        public string HtmlLongText
        {
            get => _htmlLongText;
            set
            {
                _htmlLongText = value;
                LongText = value == null ? null : Dravitia.TextConverter.Html.HtmlToText.ConvertHtmlToPlaintext(value, true);
            }
        }

        public AdditionType AdditionType { get; set; }

        /// <summary>
        /// The ID of the GAEB XML description the text was read from.
        /// </summary>
        public string DescriptionId { get; set; }

        public string AddendumNumber { get; set; }

        public StandardizedDescription StandardizedDescription { get; set; }
    }
}
