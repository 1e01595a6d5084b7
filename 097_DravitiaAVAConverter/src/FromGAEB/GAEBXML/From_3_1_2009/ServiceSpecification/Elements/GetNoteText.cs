/*
 * Converts one GAEB XML remark into a NoteText by copying its ID and CONo, reading its description
 * through the HTML reader and the standards-reference reader, and letting an optional plugin act
 * on the new note before and after the mapping.
 */
using System;
using Dravitia.AVA.Contents.ServiceSpecificationContents;
using Dravitia.GAEB.GAEBXML.Schemas.V3_1_2009;

namespace Dravitia.AVA.Converter.FromGAEB.GAEBXML.From_3_1_2009.ServiceSpecification.Elements
{
    internal class GetNoteText
    {
        private readonly tgRemark _gaebXmlNoteText;
        private NoteText _returnNoteText;

        internal GetNoteText(tgRemark givenGaebXmlNoteText)
        {
            // A null remark fails here rather than later in Get.
            _gaebXmlNoteText = givenGaebXmlNoteText ?? throw new ArgumentNullException();
        }

        internal NoteText Get(IConverterPlugin importPlugin)
        {
            _returnNoteText = new NoteText();

            // The start hook sees an empty NoteText.
            importPlugin?.HandleNoteTextStart(_returnNoteText, _gaebXmlNoteText);

            // Blank or unset IDs leave GaebXmlId at its default.
            if (_gaebXmlNoteText.ShouldSerializeID()
                && !string.IsNullOrWhiteSpace(_gaebXmlNoteText.ID))
            {
                _returnNoteText.GaebXmlId = _gaebXmlNoteText.ID;
            }
            var descriptionReader = GAEBHtmlReader.DeserializeDescription(_gaebXmlNoteText.Description.Serialize(), null);
            _returnNoteText.HtmlLongText = descriptionReader.HtmlLongText;
            _returnNoteText.ShortText = descriptionReader.ShortText;
            _returnNoteText.AdditionType = descriptionReader.AdditionType;

            if (_gaebXmlNoteText.ShouldSerializeDescription())
            {
                StandardsReferenceReader.ReadStandardReferences(_returnNoteText, _gaebXmlNoteText.Description);
            }

            // A blank CONo leaves AddendumNumber unchanged.
            if (!string.IsNullOrWhiteSpace(_gaebXmlNoteText.CONo))
            {
                _returnNoteText.AddendumNumber = _gaebXmlNoteText.CONo;
            }

            // The end hook runs after every field is set, so its changes are what gets returned.
            importPlugin?.HandleNoteTextEnd(_returnNoteText, _gaebXmlNoteText);
            return _returnNoteText;
        }
    }
}
